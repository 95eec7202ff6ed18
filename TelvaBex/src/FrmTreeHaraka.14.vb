' Builds and runs an account statement: filter controls are turned into SQL fragments for the
' account or group, cost centre, project, party, branch, currency, date or journal-number range
' and optional clinic fields. One row query and a batch of aggregate queries run through
' SilaAccountStatementQueryScope. The code then puts an opening-balance row first, computes
' running balances and binds the grid. _searchVersion and _searchBusy stop overlapping searches,
' and results are dropped when the version changes during an await. The totals DataSet is read by
' position, in the order the suffix query list is built. The results are kept in form fields for
' other handlers to use.
Imports System
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Threading
Imports DevExpress.Office.Utils
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraRichEdit.Fields
Imports System.Runtime.InteropServices.ComTypes

Partial Public Class FrmTreeHaraka

    Inherits DevExpress.XtraEditors.XtraForm
    ''' <summary>
    ''' Runs one statement search end to end. It returns with no change when the scope check fails
    ''' or when a search is already busy. Otherwise it clears the cached results first, so nothing
    ''' can read SQL or totals from an earlier search while this one runs.
    ''' </summary>
    Private Async Function PerformSearchAsync() As Task
        ' When the scope check fails, no field is reset and the buttons stay as they are.
        If Not EnsureStatementScopeForAction() Then Return
        ' Only one search runs at a time. The Finally block clears the flag, and only when this
        ' call is still the current version.
        If _searchBusy Then Return
        ' The filter counts as unapplied until the search succeeds, when CurrentSearchFilterKey is
        ' stored near the end.
        _appliedSearchFilterKey = Nothing
        ' The cached final-balance and currency SQL are rebuilt further down, and cleared again if
        ' the inputs changed while the queries ran.
        _scopedFinalBalanceSql = ""
        _scopedFinalCurrenciesSql = ""
        TreeMelsavel.Text = ""
        _statementFullBalanceAvailable = False
        _searchBusy = True
        ' Detail keys from the earlier statement are dropped, so loaded invoice details never mix
        ' with the new rows.
        _fatoraDetailKeys.Clear()
        _loadedFatoraDetailKeys.Clear()
        _allFatoraDetailsLoaded = False
        ' The version counter is compared again after every await. If anything increments it
        ' meanwhile, this call returns without binding, so older results never replace newer ones.
        _searchVersion += 1
        Dim searchStart As Integer = _searchVersion
        ' This is filled once the inputs are suspended and is disposed in Finally, so the inputs
        ' come back on every exit path.
        Dim reportInputsLock As IDisposable = Nothing
        Try


            ' The authority identity is captured before any query and compared again after the
            ' queries. A change in between discards the results.
            Dim statementAuthorityIdentity As String = SilaAccountStatementQueryScope.CurrentAuthorityIdentity()
            ' Both fragments use alias a for TblQaidNo and alias b for TblQaid, the aliases every
            ' query below uses. The branch fragment is rebuilt and compared later to detect a
            ' branch change during the search.
            Dim NativeConditionDetailsTreeID As String = StatementNativeCondition("a", "b", "DocumentID")
            Dim NativeConditionDetailsBranch As String = VelratoBranchScope.SelectedDocumentCondition("b.BranchID", BranchID.Text)


            ' Both tests are evaluated because And does not short-circuit. With an empty grid and
            ' no currency chosen, the account is checked for entries in a currency other than the
            ' system currency. If any exist, the currency picker opens before the statement is
            ' built.
            If GridView1.RowCount = 0 And OBJ.ToDec(CurrID.Text) = 0 Then
                If Await OBJ.CheckRecordExsistAsync("SELECT TOP(1) b.CurrID FROM TblQaid b JOIN TblQaidNo a ON a.QaidID=b.QaidID WHERE b.TreeID=" & OBJ.ToDec(TreeID.Text) & " AND b.CurrID<>" & TelvaBex.SysCurrID & " AND b.Del<>1" & NativeConditionDetailsBranch & NativeConditionDetailsTreeID) Then CurrName_ButtonClick(Nothing, Nothing)
            End If

            '====== شروط البحث الرئيسية==================
            Dim StrCondition As String = ""
            ' WhereTempCondition limits which accounts are included, and StrCondition limits the
            ' date or journal range. The two are kept apart because the balance queries combine
            ' them in different ways.
            Dim WhereTempCondition As String = ""


            ' These buttons are enabled again after the Try block.
            BtnSearch.Enabled = False
            BtnPrint.Enabled = False
            BtnNew.Enabled = False
            BtnPrint2.Enabled = False
            BtnPrintMotalaba.Enabled = False

            ' A failure to show the wait form is ignored so the search still runs.
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm(Me, False, False, "يرجى الانتظار", "جاري تحضير التقرير...")
            Catch
            End Try
            ' The returned IDisposable suspends the filter panels until it is disposed in Finally.
            reportInputsLock = SilaReportFilterPresentation.SuspendInputs(ReportFilterLayout, ReportDrawerLayout, PanelControl1)
            '==================================
            If OBJ.ToDec(GarmetraAmalID.Text) = 0 Then
                ' With no account, cost centre, project or active party chosen, and a scope that
                ' allows it, the form is reset instead of running an unbounded statement. Exit
                ' Try still runs the Finally block and re-enables the buttons.
                If OBJ.ToDec(TreeID.Text) = 0 And OBJ.ToDec(TreeCostID.Text) = 0 AndAlso SilaDimensionTags.ToId(ProjectID.Text) = 0 AndAlso
                   (Not VelratoPartyLinkService.Active() OrElse SilaDimensionTags.ToId(PartyID.Text) = 0) AndAlso (_canChooseGeneralAccount OrElse Not _openingStatementScope.HasScope) Then BtnNew_Click(Nothing, Nothing) : Exit Try
                ' For a chosen account, a leaf filters on its own ID, and a group expands to every
                ' account under it.
                If OBJ.ToDec(TreeID.Text) <> 0 Then
                    ' =============================== تحديد المستوي اذا كان في مجموعة او بند فرعي =========================
                    Dim nodeData = Await OBJ.GetDataTableAsync("SELECT TreeLevel, CASE WHEN TreeID NOT IN (SELECT TreeParentID FROM TblTree) THEN 1 ELSE 0 END AS IsLeaf FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text))
                    Dim nodeRow As DataRow = Nothing
                    If nodeData IsNot Nothing AndAlso nodeData.Rows.Count > 0 Then nodeRow = nodeData.Rows(0)
                    ' When the node is not found, nodeRow stays Nothing and the group branch
                    ' handles it.
                    If nodeRow IsNot Nothing AndAlso OBJ.ToDec(nodeRow("IsLeaf")) = 1 Then
                        ' حساب فرعي (ورقة) -> اختر مباشرة
                        WhereTempCondition = WhereTempCondition & " AND b.TreeID=" & OBJ.ToDec(TreeID.Text)
                    Else
                        ' مجموعة أو حساب رئيسي -> وسع النطاق مع سلف Par
                        Dim treeStringField As Object = "TreeID_" & OBJ.ToDec(TreeParentLevel.Text)
                        ' When no parent level is set, the node's own TreeLevel is read
                        ' and the next level's column is used. For example, level 2 gives
                        ' TreeID_3, and level 0 falls back to plain TreeID.
                        If OBJ.ToDec(TreeParentLevel.Text) = 0 Then
                            Dim nodeLevel = OBJ.ToDec(If(nodeRow IsNot Nothing, nodeRow("TreeLevel"), "")) : treeStringField = "TreeID_" & (nodeLevel + 1) : If nodeLevel = 0 Then treeStringField = "TreeID"
                        End If
                        ' This assigns rather than appends, but WhereTempCondition is still empty
                        ' here, so both branches leave one account filter. For example,
                        ' TreeParentLevel 2 and TreeID 15 select every ViewTree TreeID whose
                        ' TreeID_2 is 15.
                        WhereTempCondition = "AND b.TreeID IN (SELECT TreeID FROM ViewTree WHERE " & treeStringField & "=" & OBJ.ToDec(TreeID.Text) & ") "
                    End If
                End If
            ElseIf OBJ.ToDec(GarmetraAmalID.Text) <> 0 Then
                ' A GarmetraAmalID takes precedence over the account. The accounts are those used
                ' by its entries, and tblWhere later limits the rows to the same ID.
                WhereTempCondition = "AND b.TreeID IN (SELECT DISTINCT TreeID FROM TblQaid WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & ") "
            End If
            ' =================================================================================
            Dim TempFilterByBranchSarf As String = ""
            ' A cost centre limits the rows to that centre. When no account is chosen, it also
            ' supplies the account list from the entries that use it.
            If OBJ.ToDec(TreeCostID.Text) <> 0 Then
                ' ========================================================== و اختيار اي ينتم له من مراكز التكلفة
                ' اذا كان المركز المحدد لا ينتمي للبند المختار فاختر البند الذي ينتمي له المركز
                If OBJ.ToDec(TreeID.Text) = 0 Then WhereTempCondition = "AND b.TreeID IN (SELECT DISTINCT TreeID FROM TblQaid WHERE TreeCostID=" & OBJ.ToDec(TreeCostID.Text) & ") "
                TempFilterByBranchSarf = TempFilterByBranchSarf & " AND b.TreeCostID=" & OBJ.ToDec(TreeCostID.Text)
            End If
            ' A project filter always limits the rows. It also sets the account list, but only
            ' when no account, cost centre or GarmetraAmalID is chosen.
            Dim ProjectFilterBasic As String = SilaDimensionTags.ProjectCondition("b.ProjectID", ProjectID.Text)
            If ProjectFilterBasic <> "" AndAlso OBJ.ToDec(TreeID.Text) = 0 AndAlso OBJ.ToDec(TreeCostID.Text) = 0 AndAlso OBJ.ToDec(GarmetraAmalID.Text) = 0 Then
                WhereTempCondition = "AND b.TreeID IN (SELECT DISTINCT TreeID FROM TblQaid WHERE ProjectID=" & SilaDimensionTags.ToId(ProjectID.Text) & ") "
            End If
            TempFilterByBranchSarf = TempFilterByBranchSarf & ProjectFilterBasic
            TempFilterByBranchSarf = TempFilterByBranchSarf & NativeConditionDetailsBranch
            ' This copy is taken before the native tree fragment is added. NativeStrFinal uses it
            ' for the complete totals.
            Dim TempFilterWithoutNativeTree As String = TempFilterByBranchSarf
            TempFilterByBranchSarf = TempFilterByBranchSarf & NativeConditionDetailsTreeID
            ' A party is used only when no account is chosen. An empty list of owned accounts adds
            ' 1=0, so the statement is empty rather than unfiltered.
            If VelratoPartyLinkService.Active() AndAlso SilaDimensionTags.ToId(PartyID.Text) > 0 AndAlso OBJ.ToDec(TreeID.Text) = 0 Then
                Dim partyTreeIds As List(Of Long) = VelratoPartyLinkService.OwnedTreeIds(OBJ.SQLconn.ConnectionString, SilaDimensionTags.ToId(PartyID.Text))
                WhereTempCondition = WhereTempCondition & If(partyTreeIds.Count <> 0, " AND b.TreeID IN (" & String.Join(",", partyTreeIds) & ")", " AND 1=0")
            End If
            ' The scope constraint is appended last, so it holds even when an earlier branch
            ' replaced WhereTempCondition.
            WhereTempCondition = WhereTempCondition & StatementScopeQaidConstraint("b.TreeID", "b.GarmetraAmalID")
            ' فلتر من / إلى على حقل QaidID: إذا تم تحديد كلا الطرفين نجعلهما نطاقاً،
            ' أو طرفاً واحداً (> فقط أو < فقط) حسب ما وُضع في الحقلَين.
            If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing And OBJ.ToDec(FromQaidID.Text) = 0 And OBJ.ToDec(ToQaidID.Text) = 0 Then StrCondition = StrCondition & " AND a.DocumentDate BETWEEN '" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & StatementEndDateText() & "' "
            ' Journal numbers take precedence over dates. Clearing the date editors makes the
            ' balance queries further down take the journal-number branch.
            If OBJ.ToDec(FromQaidID.Text) <> 0 And OBJ.ToDec(ToQaidID.Text) <> 0 Then
                FromDate.EditValue = Nothing : ToDate.EditValue = Nothing
                StrCondition = StrCondition & " AND a.QaidID >=" & OBJ.ToDec(FromQaidID.Text) & " AND a.QaidID <=" & OBJ.ToDec(ToQaidID.Text) & " "
            End If
            ' When both numbers are set, this block also runs and repeats the lower bound. From
            ' 100 and To 200 still select journals 100 to 200.
            If OBJ.ToDec(FromQaidID.Text) <> 0 Then
                FromDate.EditValue = Nothing : ToDate.EditValue = Nothing
                StrCondition = StrCondition & " AND a.QaidID >=" & OBJ.ToDec(FromQaidID.Text)
            ElseIf OBJ.ToDec(ToQaidID.Text) <> 0 Then
                FromDate.EditValue = Nothing : ToDate.EditValue = Nothing
                StrCondition = StrCondition & " AND a.QaidID <=" & OBJ.ToDec(ToQaidID.Text) & " "
            End If
            Dim nativeStrCondition As String = ""
            ' The pending toggle either shows only DocumentWait=1 rows or excludes them. The
            ' final-balance and currency queries ignore the toggle and always use DocumentWait<>1.
            If ChWaitHarakaOnly.IsOn Then nativeStrCondition = nativeStrCondition & " AND b.DocumentWait=1" Else nativeStrCondition = nativeStrCondition & " AND b.DocumentWait<>1"
            ' Captured once and compared after the queries, so a change to the hospital setting
            ' during the search discards the results.
            Dim hospColumns As Boolean = HospitalColumns ' جلب جميع التفاصيل
            ' The user and the connection are snapshotted for the same check after the queries.
            Dim ReportUser As Long = OBJ.ToDec(TelvaBex.User)
            Dim reportConnection As String = OBJ.SQLconn.ConnectionString
            ' =================================
            ' بناء علاقات العيادة بشكل ديناميكي فقط عند الحاجة  ثم جلب جميع التفاصيل
            Dim QaidLeftJoin As String = ""
            ' Without clinic columns the default enrichment column text is used, so StrFinal keeps
            ' its shape.
            Dim statementKhedmaColumn As String = SilaAccountStatementMedicalPolicy.EmptyEnrichmentColumns()
            If hospColumns Then
                ' Each OUTER APPLY picks at most one service record, through DocumentType 22
                ' sheets, and one operation record, through type 23, per line. Lines with no match
                ' are kept, with NULL columns. The cash and card amounts are selected only when
                ' SplitColumnsExist reports them.
                QaidLeftJoin = " OUTER APPLY (SELECT TOP(1) k.VisitFatra, k.PayMethod, k.ChPrivate, k.ChCompany, k.ComNo" &
                               If(Not VelratoHospitalSettlement.SplitColumnsExist(OBJ.SQLconn), "", ", k.HospitalCashAmount, k.HospitalCardAmount") &
                               " FROM TblKhedma k JOIN TblSheet s1 ON s1.SheetID=b.DocumentType " &
                               "WHERE s1.DocumentType=22 AND k.FatoraID=b.DocumentID AND k.Del<>1) Khedma" &
                               " OUTER APPLY (SELECT TOP(1) m.ComNo FROM TblAlamalyat m JOIN TblSheet s2 ON s2.SheetID=b.DocumentType " &
                               "WHERE s2.DocumentType=23 AND m.AmalyaNo =b.DocumentID AND m.Del<>1) Alamalyat "

                ' أسلوب اندماج بدون تكرار للأعمدة ( بدون *  )
                Dim PayChannelProjection As String =
                    If(VelratoHospitalSettlement.SplitColumnsExist(OBJ.SQLconn),
                       "CASE WHEN (ISNULL(Khedma.HospitalCashAmount,0)>0 AND ISNULL(Khedma.HospitalCardAmount,0)>0) THEN N'مختلط' " &
                       "WHEN ISNULL(Khedma.HospitalCardAmount,0)>0 THEN N'بطاقة' " &
                       "WHEN ISNULL(Khedma.HospitalCashAmount,0)>0 THEN N'نقدي' " &
                       "WHEN ISNULL(Khedma.PayMethod,-1)=2 THEN N'بطاقة' ELSE N'غير محدد' END AS PayChannelName, ",
                       "CASE WHEN ISNULL(Khedma.PayMethod,-1)=2 THEN N'بطاقة' ELSE N'غير محدد' END AS PayChannelName, ")
                ' PayMethod 0 and 2 map to the same label and 1 maps to another; NULL, coalesced
                ' to -1, shows '-'. ComName tries the service company, then the operation company,
                ' then the patient's company. NULLIF turns 0 into NULL so that COALESCE skips it.
                ' The list ends in a comma because SelectDimensionCondition follows.
                statementKhedmaColumn =
                    " ISNULL(Khedma.VisitFatra, N'-') AS VisitFatra, " &
                    "ISNULL(Khedma.PayMethod, -1) AS PayMethod, " &
                    "ISNULL(Khedma.ChPrivate, 0) AS ChPrivate, ISNULL(Khedma.ChCompany, 0) AS ChCompany, " &
                    "CASE ISNULL(Khedma.PayMethod, -1) " &
                    "WHEN 0 THEN N'نقدي' WHEN 1 THEN N'آجل' WHEN 2 THEN N'نقدي' ELSE N'-' END AS PayMethodName, " &
                    PayChannelProjection &
                    "ISNULL((SELECT TOP(1) SickName FROM TblSick WHERE SickNo=b.SickNo), N'-') AS SickName, " &
                    "ISNULL((SELECT TOP(1) EiadaName FROM TblEiada WHERE EiadaNo=b.EiadaNo), N'-') AS EiadaName, " &
                    "ISNULL((SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=b.DocNo), N'-') AS DocName, " &
                    "ISNULL((SELECT TOP(1) ComName FROM TblCompany WHERE ComNo=COALESCE(NULLIF(Khedma.ComNo, 0), " &
                    "NULLIF(Alamalyat.ComNo, 0), (SELECT TOP(1) ComNo FROM TblSick WHERE SickNo=b.SickNo))), N'-') AS ComName, "
            End If
            ' ==============================================
            ' بناء جُمل الشروط الخاصة بالعيادة (تتحقق فقط إذا كانت الأعمدة الطبية مفعلة لتجنب خطأ في الاستعلام)
            Dim hospConditions As String = ""
            ' These filters refer to the Khedma alias, which exists only when the OUTER APPLY
            ' joins were built. That is why they are guarded by hospColumns.
            If hospColumns Then
                ' The EnterNo range can be closed, lower-bounded or upper-bounded, depending on
                ' which numbers are non-zero.
                If OBJ.ToDec(FromEnterNo.Text) <> 0 And OBJ.ToDec(ToEnterNo.Text) <> 0 Then
                    hospConditions = hospConditions & " AND b.EnterNo >=" & OBJ.ToDec(FromEnterNo.Text) & " AND b.EnterNo <=" & OBJ.ToDec(ToEnterNo.Text) & " "
                ElseIf OBJ.ToDec(FromEnterNo.Text) <> 0 Then
                    hospConditions = hospConditions & " AND b.EnterNo >=" & OBJ.ToDec(FromEnterNo.Text) & " "
                ElseIf OBJ.ToDec(ToEnterNo.Text) <> 0 Then
                    hospConditions = hospConditions & " AND b.EnterNo <=" & OBJ.ToDec(ToEnterNo.Text) & " "
                End If
                ' Empty text and the all item add no filter. The other values go through SqlText
                ' before being embedded.
                If CmbVisitFatra.Text.Trim <> "" AndAlso CmbVisitFatra.Text.Trim <> "الـكــــل" Then hospConditions = hospConditions & " AND Khedma.VisitFatra=N'" & SqlText(CmbVisitFatra.Text) & "' "

                ' Index 0 means all. Index n filters PayMethod n-1, so index 2 gives PayMethod=1.
                If CmbPayMethod.SelectedIndex > 0 Then hospConditions = hospConditions & " AND ISNULL(Khedma.PayMethod, -1)=" & (CmbPayMethod.SelectedIndex - 1) & " "
                ' ============= =========== =========== =========== =============فلترة بعلاقة الحساب بالمريض (فقط)
                If Not ChPrivate.Checked Or Not ChCompany.Checked Then
                    If ChPrivate.Checked AndAlso Not ChCompany.Checked Then
                        hospConditions = hospConditions & " AND ISNULL(Khedma.ChPrivate, 0)=1 AND ISNULL(Khedma.ChCompany, 0)=0 "
                    ElseIf Not ChPrivate.Checked AndAlso ChCompany.Checked Then
                        ' شركات فقط (غير شامل أجل/بطاقة)
                        hospConditions = hospConditions & " AND ISNULL(Khedma.ChPrivate, 0)=0 AND ISNULL(Khedma.ChCompany, 0)=1 "
                    Else
                        ' لا يوجد أي اختيار فعّال كمثال
                        hospConditions = hospConditions & " AND 1=0 "
                    End If
                End If
                ' ================================ فلترة طريقة الدفع (مستقل عن العلاقة)
                If Not ChNaqdy.Checked Or Not ChAjel.Checked Or Not ChCard.Checked Or Not ChAllCompany.Checked Then
                    ' Each checked box adds a term that begins with " OR ", and Substring(4)
                    ' removes the first one. With cash and card checked, the result is AND
                    ' ((ChPrivate=1 AND PayMethod=0) OR (ChPrivate=1 AND PayMethod=2)). With none
                    ' checked, it is 1=0.
                    Dim payWhere As String = ""
                    If ChNaqdy.Checked Then payWhere = payWhere & " OR (ISNULL(Khedma.ChPrivate, 0)=1 AND ISNULL(Khedma.PayMethod, -1)=0) "
                    If ChAjel.Checked Then payWhere = payWhere & " OR (ISNULL(Khedma.ChPrivate, 0)=1 AND ISNULL(Khedma.PayMethod, -1)=1) "
                    If ChCard.Checked Then payWhere = payWhere & " OR (ISNULL(Khedma.ChPrivate, 0)=1 AND ISNULL(Khedma.PayMethod, -1)=2) "
                    If ChAllCompany.Checked Then
                        payWhere = payWhere & " OR (ISNULL(Khedma.ChCompany, 0)=1 OR (ISNULL(Khedma.ChPrivate, 0)=1 AND ISNULL(Khedma.PayMethod, -1) IN (1, 2))) "
                    End If
                    If payWhere.Trim <> "" Then hospConditions = hospConditions & " AND (" & payWhere.Substring(4) & ") " Else hospConditions = hospConditions & " AND 1=0 "
                End If
            End If

            ' ==============================================
            Dim tblWhere As String = ""
            ' This is an extra GarmetraAmalID limit on the lines, besides the account list built
            ' earlier.
            If OBJ.ToDec(GarmetraAmalID.Text) <> 0 Then tblWhere = tblWhere & " AND GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text)


            ' ================================ جملة الأعمدة المؤقته في الحساب """""""""""""""
            Dim HarakaFromDate As String = ""
            Dim HarakaFromDateBetween As String = ""
            Dim HarakaBetween As String = ""
            ' With no currency, the system-currency columns ma and da are used. Otherwise Currma
            ' and Currda are aliased to ma and da and the rows are limited to that currency. The
            ' n3 text columns are for display, and the __Number_ copies carry exact values for
            ' arithmetic.
            If OBJ.ToDec(CurrID.Text) = 0 Then
                HarakaFromDate = " FORMAT(ma, 'n3') AS ma, FORMAT(da, 'n3') AS da, CAST(ma AS decimal(28,6)) AS __Number_ma, CAST(da AS decimal(28,6)) AS __Number_da, "

                HarakaBetween = " FORMAT(SUM(ma-da), 'n3') "
            ElseIf OBJ.ToDec(CurrID.Text) <> 0 Then
                HarakaFromDate = " FORMAT(Currma, 'n3') AS ma, FORMAT(Currda, 'n3') AS da, CAST(Currma AS decimal(28,6)) AS __Number_ma, CAST(Currda AS decimal(28,6)) AS __Number_da, "

                HarakaBetween = " FORMAT(SUM(Currma-Currda), 'n3') "
                HarakaFromDateBetween = " AND b.CurrID=" & OBJ.ToDec(CurrID.Text)
            End If
            ' ================================ جملة عدم الترتيب بالتاريخ
            Dim StrLine As String = ""
            ' The running balance follows this order: date, save time, journal, then line number,
            ' or journal only.
            If OrderByDate.Checked Then StrLine = " CAST(a.DocumentDate AS date), CAST(a.SaveTime AS time(7)), a.QaidID, b.IDNumber" Else StrLine = " a.QaidID"
            ' ================================جملة تحديد الاعمدة =================
            Dim SelectDimensionCondition As String = "*"
            ' Clinic mode keeps *. Otherwise the dimension columns are chosen from the schema. A
            ' connection string enters the shared cache, guarded by AllDimensionColumnsLock, only
            ' when all three columns exist. A schema missing one of them is probed again on every
            ' search.
            If Not hospColumns Then
                Dim canUseAllDimensionColumns As Boolean
                SyncLock AllDimensionColumnsLock
                    canUseAllDimensionColumns = AllDimensionColumnsCompanies.Contains(If(OBJ.SQLconn IsNot Nothing, OBJ.SQLconn.ConnectionString, ""))
                End SyncLock
                If canUseAllDimensionColumns Then
                    SelectDimensionCondition = SilaAccountStatementMedicalPolicy.RecordColumns(False, True, True, True)
                Else
                    ' COL_LENGTH returns NULL for a missing column, so each flag is 1 only when
                    ' its column exists on dbo.TblQaid.
                    Dim authoritySchema = OBJ.GetDataTable(
                        "SELECT " &
                        "CASE WHEN COL_LENGTH(N'dbo.TblQaid',N'ProjectID') IS NULL THEN 0 ELSE 1 END AS HasProject," &
                        "CASE WHEN COL_LENGTH(N'dbo.TblQaid',N'BranchID') IS NULL THEN 0 ELSE 1 END AS HasBranch," &
                        "CASE WHEN COL_LENGTH(N'dbo.TblQaid',N'ProjectItemID') IS NULL THEN 0 ELSE 1 END AS HasProjectItem")
                    Try
                        ' Anything other than exactly one row throws, and the outer Catch reports
                        ' it as a search failure.
                        If authoritySchema Is Nothing OrElse authoritySchema.Rows.Count <> 1 Then _
                        Throw New InvalidOperationException("تعذر التحقق من أعمدة أبعاد كشف الحساب.")
                        Dim hasProjectColumn As Boolean = CInt(authoritySchema.Rows(0)("HasProject")) = 1
                        Dim hasBranchColumn As Boolean = CInt(authoritySchema.Rows(0)("HasBranch")) = 1
                        Dim hasProjectItemColumn As Boolean =
                            CInt(authoritySchema.Rows(0)("HasProjectItem")) = 1
                        If hasProjectColumn AndAlso hasBranchColumn AndAlso hasProjectItemColumn Then
                            SyncLock AllDimensionColumnsLock
                                AllDimensionColumnsCompanies.Add(If(OBJ.SQLconn IsNot Nothing, OBJ.SQLconn.ConnectionString, ""))
                            End SyncLock
                        End If
                        SelectDimensionCondition = SilaAccountStatementMedicalPolicy.RecordColumns(
                        False, hasProjectColumn, hasBranchColumn, hasProjectItemColumn)
                    Finally
                        ' The schema table is disposed whether or not the checks above throw.
                        authoritySchema?.Dispose()
                    End Try
                End If
            End If
            ' Melsavel and __Number_Melsavel are placeholders that are filled in by the running-balance
            ' loop.
            Dim StrFinal As String = "SELECT " & HarakaFromDate & "  " &
                                     statementKhedmaColumn & " " &
                                     SelectDimensionCondition &
                                     ", (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=b.TreeID) AS TreeName, " &
                                     " (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=b.TreeCostID) AS TreeCostName, " &
                                     If(SilaReportDimensions.ProjectsVisible(), "(SELECT ProjectName FROM TblProject WHERE ProjectID=b.ProjectID) AS ProjectName, ", "") &
                                     If(SilaReportDimensions.BranchesVisible(), "(SELECT BranchName FROM TblBranch WHERE BranchID=b.BranchID) AS BranchName, ", "") &
                                     "(SELECT CurrName FROM TblCurrency WHERE CurrID=b.CurrID) AS CurrName, " &
                                     "(SELECT DocumentType FROM TblSheet WHERE SheetID=b.DocumentType) AS FormType_Number, " &
                                     "(SELECT SheetName FROM TblSheet WHERE SheetID=b.DocumentType) AS DocumentTypeName, " &
                                     "(SELECT FatoraDetailsNote FROM TblFatora WHERE FatoraID=b.DocumentID AND DocumentType=b.DocumentType) AS FatoraDetailsNote, " &
                                     "Melsavel='0.000', CAST(0 AS decimal(28,6)) AS __Number_Melsavel " &
                                     "FROM TblQaidNo a JOIN TblQaid b On (a.QaidID=b.QaidID) " & QaidLeftJoin & "  WHERE  b.Del<>1  " &
                                     StrCondition & HarakaFromDateBetween & WhereTempCondition &
                                     TempFilterByBranchSarf & nativeStrCondition & tblWhere &
                                     hospConditions &
                                     " ORDER BY " & StrLine & " "
            ' The same aggregate head is reused by every total query. It has no WHERE of its own,
            ' so each caller appends " WHERE ..." followed by fragments that begin with AND.
            Dim AmalyaBetween As String = ""
            Dim SHarakaBetween As String = ""
            If OBJ.ToDec(CurrID.Text) <> 0 Then
                AmalyaBetween = "SUM(Currma-Currda)"
            Else
                AmalyaBetween = "SUM(ma-da)"
            End If
            If OBJ.ToDec(CurrID.Text) <> 0 Then
                SHarakaBetween = "SUM(Currma) AS __Number_Debit,SUM(Currda) AS __Number_Credit,"
            Else
                SHarakaBetween = "SUM(ma) AS __Number_Debit,SUM(da) AS __Number_Credit,"
            End If

            Dim StrFinalMojamAmalyat As String = "SELECT " & SHarakaBetween & AmalyaBetween & " AS __Number_TreeMelsavel, " & HarakaBetween & " As TreeMelsavel FROM TblQaidNo a JOIN TblQaid b ON a.QaidID=b.QaidID " & QaidLeftJoin
            ' The opening and period totals use scopedBalanceCondition, which follows the pending
            ' toggle. The final balance uses scopedPeriodCondition, which drops the toggle and
            ' forces DocumentWait<>1. Neither includes StrCondition, so the final balance covers
            ' every date.
            Dim scopedBalanceCondition As String = HarakaFromDateBetween & WhereTempCondition & TempFilterByBranchSarf & nativeStrCondition & tblWhere & hospConditions & " AND b.Del<>1 "
            Dim scopedPeriodCondition As String = HarakaFromDateBetween & WhereTempCondition & TempFilterByBranchSarf & tblWhere & hospConditions & " AND b.Del<>1 "
            _scopedFinalBalanceSql = StrFinalMojamAmalyat & " WHERE b.DocumentWait<>1 " & scopedPeriodCondition
            ' The per-currency breakdown leaves out the currency filter, so every currency appears
            ' even when one is chosen. Rows are grouped by CurrID.
            _scopedFinalCurrenciesSql =
            "SELECT (SELECT CurrName FROM TblCurrency WHERE CurrID=b.CurrID) AS CurrName, " &
            "SUM(b.Currma-b.Currda) AS CurrMelsavel FROM TblQaidNo a " &
            "JOIN TblQaid b ON a.QaidID=b.QaidID " & QaidLeftJoin &
            " WHERE b.DocumentWait<>1 " & WhereTempCondition &
            TempFilterByBranchSarf & tblWhere & hospConditions & " AND b.Del<>1 GROUP BY b.CurrID"
            ' This returns one row when any movement exists in scope. Table 0 of the totals
            ' decides whether an opening row is added.
            Dim StatementMovementSql As String =
                "SELECT TOP(1) CAST(1 AS int) AS HasMovement FROM TblQaidNo a " &
                "JOIN TblQaid b ON a.QaidID=b.QaidID " & QaidLeftJoin &
                " WHERE b.Del<>1 " & scopedBalanceCondition
            ' =================================== شرط اضافة العمود المؤقت للرصيد السابق "
            ' =================================== & شرط اضافة العمود المؤقت للرصيد  السابق بدون التاريخ وشرط اضافة العمود المؤقت لحركة الفترة
            Dim NumberStringBefore As String = ""
            Dim TempMelsavelBetween As String = ""
            ' The reset stops an opening balance from an earlier search being reused when no
            ' before query runs.
            TreeMelsavelBefore = 0
            ' The opening balance covers everything before FromDate, or before FromQaidID when
            ' both journal numbers are set.
            If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then

                NumberStringBefore = StrFinalMojamAmalyat & " WHERE  DocumentDate < '" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' " & scopedBalanceCondition
                TempMelsavelBetween = StrFinalMojamAmalyat & " WHERE  DocumentDate BETWEEN '" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & StatementEndDateText() & "' " & scopedBalanceCondition
            ElseIf OBJ.ToDec(FromQaidID.Text) <> 0 And OBJ.ToDec(ToQaidID.Text) <> 0 Then
                NumberStringBefore = StrFinalMojamAmalyat & " WHERE  a.QaidID <" & OBJ.ToDec(FromQaidID.Text) & " " & scopedBalanceCondition
                TempMelsavelBetween = StrFinalMojamAmalyat & " WHERE  a.QaidID >=" & OBJ.ToDec(FromQaidID.Text) & " " & "AND a.QaidID <=" & OBJ.ToDec(ToQaidID.Text) & " " & scopedBalanceCondition
            Else
                TempMelsavelBetween = StrFinalMojamAmalyat & " WHERE b.Del<>1 " & scopedBalanceCondition
            End If
            ' Whatever branch ran above, the period total is rebuilt here from StrCondition, so it
            ' uses the same range as the visible rows.
            TempMelsavelBetween = StrFinalMojamAmalyat & " WHERE b.Del<>1 " & StrCondition & scopedBalanceCondition
            ' When only FromQaidID is set, the opening balance covers the journals below it.
            If NumberStringBefore = "" AndAlso OBJ.ToDec(FromQaidID.Text) > 0 Then
                NumberStringBefore = StrFinalMojamAmalyat & " WHERE a.QaidID<" & OBJ.ToDec(FromQaidID.Text) & scopedBalanceCondition
            End If
            '==================================================
            '' مجموع الرصيد في الفواتير اخر سطر  =======================================
            Dim NativeStrFinal As String = WhereTempCondition & TempFilterWithoutNativeTree & tblWhere & hospConditions & " AND b.Del<>1 "
            Dim statementLineSql As String =
                StrFinalMojamAmalyat & " WHERE b.DocumentWait<>1 " & HarakaFromDateBetween & NativeStrFinal
            Dim statementFatoraSelectorSql As String =
                "SELECT DISTINCT a.SaveUser AS OwnerUser,a.DocumentType AS SheetID," &
                "CASE WHEN b.DocumentType=a.DocumentType AND b.DocumentID=a.DocumentID " &
                "THEN 1 ELSE 0 END AS IdentityMatches " &
                "FROM TblQaid b LEFT JOIN TblQaidNo a ON a.QaidID=b.QaidID " & QaidLeftJoin &
                " WHERE b.DocumentWait<>1 " & NativeStrFinal
            Dim statementFullCurrencySql As String =
                "SELECT (SELECT CurrName FROM TblCurrency WHERE CurrID=b.CurrID) AS CurrName," &
                "SUM(b.Currma-b.Currda) AS CurrMelsavel FROM TblQaidNo a " & "JOIN TblQaid b ON a.QaidID=b.QaidID " & QaidLeftJoin &
                " WHERE b.DocumentWait<>1 " & NativeStrFinal & " GROUP BY b.CurrID"
            ' ================================================================
            Dim reportConnectionString As String = reportConnection
            ' The complete-totals scope uses account 0 and no dates or exact numbers. The currency
            ' falls back to the system currency when none is chosen. The same scope also gives the
            ' printed branch name.
            Dim statementAccountId As Long = 0
            Dim statementCurrencyId As Long
            If SilaDimensionTags.ToId(CurrID.Text) <= 0 Then statementCurrencyId = OBJ.ToDec(SysCurrID) Else statementCurrencyId = SilaDimensionTags.ToId(CurrID.Text)
            Dim statementSystemCurrencyId As Long = OBJ.ToDec(SysCurrID)
            Dim statementBranchId As Long = SilaDimensionTags.ToId(BranchID.Text)
            Dim statementEnd As System.Nullable(Of Date) = Nothing
            Dim statementStart As System.Nullable(Of Date) = Nothing
            Dim statementExactQaidId As System.Nullable(Of Long) = Nothing
            Dim statementExactEnterNo As System.Nullable(Of Long) = Nothing
            Dim statementScope = SilaScopedAccountBalance.CaptureForBranchRequest(reportConnectionString,
                statementAccountId, statementCurrencyId, statementSystemCurrencyId, statementBranchId,
                statementEnd, statementStart, statementExactQaidId, statementExactEnterNo)
            Dim NumberString As String = _scopedFinalBalanceSql
            ' The suffix order is movement, optional opening, period, final, currencies, then
            ' optional restricted. With an opening query the indexes are 0 to 4; without one, the
            ' currency table is at 3. The reads below index TempData.Tables in this order.
            Dim statementSuffix As New List(Of String) From {
                StatementMovementSql
            }
            If NumberStringBefore <> "" Then statementSuffix.Add(NumberStringBefore)
            statementSuffix.Add(TempMelsavelBetween)
            statementSuffix.Add(NumberString)
            ' The index is taken before the Add, so it points at the currency query.
            Dim statementCurrencyQueryIndex As Integer = statementSuffix.Count

            statementSuffix.Add(_scopedFinalCurrenciesSql)
            ' =======================================================================================================================
            ' ===================================== استعلام مؤقت لتخزين بيانات الفواتير الموجودة في التقرير =============================
            ' =======================================================================================================================
            Dim restrictedStatementQueryIndex As Integer = -1
            ' In a restricted session one more total is added and its index is recorded. Its debit
            ' and credit are appended to the rows later.
            If SilaDocumentClassification.IsRestrictedSession Then
                restrictedStatementQueryIndex = statementSuffix.Count
                statementSuffix.Add(
                    StrFinalMojamAmalyat & " WHERE b.Del<>1 " & StrCondition & scopedBalanceCondition &
                    SilaClassifiedStatementRows.RestrictedJournalCondition("a")
                )
            End If
            ' =====================================================================================================================
            ' =================== تنفيذ الاستعلام ودمج البيانات مع جدول التفاصيل لعرض النتائج
            ' Execute the initial DataSet query on a background thread so the UI stays responsive.
            Dim statementRead As SilaAccountStatementReadSnapshot =
                Await SilaAccountStatementQueryScope.ReadStatementAsync(
                    VelratoDocumentClassificationRuntime.DisplaySource(reportConnection), StrFinal, statementSuffix.ToArray(),
                    SilaDocumentClassification.IsRestrictedSession
                )
            Dim statementTable As DataTable = statementRead.Rows
            Dim TempData As DataSet = statementRead.Totals
            ' If another search began or the form closed during the await, the result is dropped
            ' here.
            If searchStart <> _searchVersion OrElse MyBase.IsDisposed Then Return

            ' Read the full statement totals through the same local permission and
            ' lineage scope used by the visible lines, preventing the expenses and
            ' roll-up nodes from displaying an unrelated global balance.
            Dim statementTotalsTask = SilaAccountStatementQueryScope.ReadCompleteTotalsAsync(
                reportConnection,
                statementScope,
                statementFatoraSelectorSql,
                statementLineSql,
                statementFullCurrencySql
            )
            ' The complete totals are read only after the visible rows have passed the version
            ' check.
            Dim statementTotals As SilaAccountStatementCompleteTotals = Await statementTotalsTask
            If searchStart <> _searchVersion OrElse MyBase.IsDisposed Then Return
            Dim statementHasMovement As Boolean = TempData.Tables(0).Rows.Count > 0
            ' Table 0 is the movement probe, so reading starts at 1. The counter moves past the
            ' opening table only when that query was added.
            Dim currentTable As Integer = 1
            Dim TreeMelsavelBeforenumber As Decimal = 0
            Dim TreeMelsavelBetweennumber As Decimal = 0
            If NumberStringBefore <> "" Then
                If TempData.Tables(currentTable).Rows.Count > 0 Then
                    ' The formatted value decides the debit or credit side of the opening row. The
                    ' __Number_ value fills its numeric columns.
                    TreeMelsavelBefore = OBJ.ToDec(TempData.Tables(currentTable).Rows(0)("TreeMelsavel"))
                End If
                If TempData.Tables(currentTable).Rows.Count > 0 Then TreeMelsavelBeforenumber = VelratoNumberOutputOnly.DecimalField(TempData.Tables(currentTable).Rows(0), "__Number_TreeMelsavel")
                currentTable += 1
            End If
            ' The restricted amounts go into statementTable before the opening row is inserted.
            If restrictedStatementQueryIndex >= 0 AndAlso
            TempData.Tables(restrictedStatementQueryIndex).Rows.Count > 0 Then
                Dim restrictedRunningTotals As DataRow =
                    TempData.Tables(restrictedStatementQueryIndex).Rows(0)
                SilaClassifiedStatementRows.AppendRestrictedAmounts(
                    statementTable,
                    VelratoNumberOutputOnly.DecimalField(restrictedRunningTotals, "__Number_Debit"),
                    VelratoNumberOutputOnly.DecimalField(restrictedRunningTotals, "__Number_Credit")
                )
            End If
            TreeMelsavelBtween = 0
            ' The period total comes from the table after the optional opening one.
            If TempData.Tables(currentTable).Rows.Count > 0 Then TreeMelsavelBtween = OBJ.ToDec(TempData.Tables(currentTable).Rows(0)("TreeMelsavel"), "n3")
            If TempData.Tables(currentTable).Rows.Count > 0 Then TreeMelsavelBetweennumber = VelratoNumberOutputOnly.DecimalField(TempData.Tables(currentTable).Rows(0), "__Number_TreeMelsavel")
            currentTable += 1

            Dim TreeMojamAmalyat As Decimal = 0
            ' currentTable now points at the final-balance query, which holds the closing balance
            ' shown under the grid.
            If TempData.Tables(currentTable).Rows.Count > 0 Then TreeMojamAmalyat = OBJ.ToDec(TempData.Tables(currentTable).Rows(0)("TreeMelsavel"), "n3")
            Dim TreeMojamAmalyatnumber As Decimal = 0
            If TempData.Tables(currentTable).Rows.Count > 0 Then TreeMojamAmalyatnumber = VelratoNumberOutputOnly.DecimalField(TempData.Tables(currentTable).Rows(0), "__Number_TreeMelsavel")
            ' ' =========================================================================
            ' ' ==================================== اضافة السطر الاول والاخير المؤقت =================================
            ' =========================================================================
            '================== السطر الاول ============================
            If statementHasMovement OrElse TreeMelsavelBefore <> 0 Then
                Dim TempRow As DataRow = statementTable.NewRow

                ' A negative balance is shown as credit and a positive one as debit. For example,
                ' -150 gives da 150.000 and ma 0.
                If TreeMelsavelBefore < 0 Then
                    TempRow("da") = Format(Math.Abs(TreeMelsavelBefore), "n3")
                    TempRow("ma") = OBJ.ToDec(0, "n3")
                ElseIf TreeMelsavelBefore > 0 Then
                    TempRow("da") = OBJ.ToDec(0, "n3")
                    TempRow("ma") = Format(Math.Abs(TreeMelsavelBefore), "n3")
                Else
                    TempRow("da") = OBJ.ToDec(0, "n3")
                    TempRow("ma") = Format(Math.Abs(TreeMelsavelBefore), "n3")
                End If
                Try

                    ' Only the text after the first '-' is kept, so "1101-Cash" becomes "Cash". A
                    ' failure here is ignored and the name stays blank.
                    TempRow("TreeName") = If(Not TreeName.Text.Contains("-"),
                                                     TreeName.Text.Trim, TreeName.Text.Split("-"c)(1).Trim)
                Catch
                End Try
                ' DocumentType 0 marks the row as the opening balance, not a document.
                TempRow("DocumentTypeName") = "رصيد سابق"
                TempRow("DocumentType") = 0
                ' Clinic columns exist only in some column sets, so each one is filled only when
                ' present.
                If statementTable.Columns.Contains("EnterNo") Then TempRow("EnterNo") = 0
                If statementTable.Columns.Contains("VisitFatra") Then TempRow("VisitFatra") = "-"
                If statementTable.Columns.Contains("PayMethod") Then TempRow("PayMethod") = -1
                If statementTable.Columns.Contains("PayMethodName") Then TempRow("PayMethodName") = "-"
                If statementTable.Columns.Contains("PayChannelName") Then TempRow("PayChannelName") = "-"
                If statementTable.Columns.Contains("SickName") Then TempRow("SickName") = "-"
                If statementTable.Columns.Contains("EiadaName") Then TempRow("EiadaName") = "-"
                If statementTable.Columns.Contains("DocName") Then TempRow("DocName") = "-"
                If statementTable.Columns.Contains("ComName") Then TempRow("ComName") = "-"
                ' The numeric columns follow the same sign rule as above, so -150 gives
                ' __Number_ma 0 and __Number_da 150.
                TempRow("__Number_ma") = If(TreeMelsavelBeforenumber > 0, TreeMelsavelBeforenumber, 0D)
                TempRow("__Number_da") = If(TreeMelsavelBeforenumber < 0, Decimal.Negate(TreeMelsavelBeforenumber), 0D)
                ' The row is inserted at index 0 so that the running balance starts from it.
                statementTable.Rows.InsertAt(TempRow, 0)
            End If

            Dim rowsumme As Decimal
            If statementTable.Rows.Count > 0 Then
                Dim currMaPeriodSum As Decimal = 0
                Dim currDaPeriodSum As Decimal = 0
                Dim runningBalance As Decimal = 0
                ' Single-pass running balance.
                For ipik As Integer = 0 To statementTable.Rows.Count - 1
                    ' The exact balance uses the __Number_ columns. With an opening debit of 100
                    ' and then a line with da 30, the balances are 100 and then 70.
                    runningBalance += VelratoNumberOutputOnly.DecimalField(statementTable.Rows(ipik), "__Number_ma") - VelratoNumberOutputOnly.DecimalField(statementTable.Rows(ipik), "__Number_da")
                    statementTable.Rows(ipik)("__Number_Melsavel") = runningBalance
                    ' The displayed Melsavel is a separate running sum, parsed from the formatted
                    ' ma and da text.
                    Dim currMaLine As Decimal = OBJ.ToDec(statementTable.Rows(ipik)("ma"))
                    Dim currDaLine As Decimal = OBJ.ToDec(statementTable.Rows(ipik)("da"))
                    currMaPeriodSum = currMaPeriodSum + currMaLine
                    currDaPeriodSum += currDaLine
                    ' After the loop, rowsumme holds the last running balance. With an empty table
                    ' it keeps its default of 0, and SumMelsavel becomes 0.000.
                    rowsumme = currMaPeriodSum - currDaPeriodSum
                    statementTable.Rows(ipik)("Melsavel") = OBJ.ToDec(rowsumme, "n3")
                Next
            End If
            ' =========================================================================
            ' ==================================== اجمالي صفحة وكل الصفحات =================================
            ' =========================================================================
            ' =========================================================================
            SumMa = OBJ.ToDec(statementTable.AsEnumerable().Sum(Function(dr) OBJ.ToDec(dr("ma"), "n3")), "n3")
            SumDa = OBJ.ToDec(statementTable.AsEnumerable().Sum(Function(dr) OBJ.ToDec(dr("da"), "n3")), "n3")
            SumMelsavel = OBJ.ToDec(rowsumme, "n3")
            ' =========================================================================
            If ReportUser <> CLng(OBJ.ToDec(TelvaBex.User)) OrElse OBJ.SQLconn Is Nothing OrElse
                Not String.Equals(reportConnection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse
                hospColumns <> HospitalColumns OrElse
                Not String.Equals(statementAuthorityIdentity, SilaAccountStatementQueryScope.CurrentAuthorityIdentity(), StringComparison.Ordinal) OrElse
                Not String.Equals(NativeConditionDetailsBranch, VelratoBranchScope.SelectedDocumentCondition("b.BranchID", BranchID.Text), StringComparison.Ordinal) Then
                ' The user, connection, hospital setting, authority or branch changed during the
                ' queries. The results are discarded and Exit Try runs Finally.
                GridControl1.DataSource = Nothing : _scopedFinalBalanceSql = "" : _scopedFinalCurrenciesSql = "" : Exit Try
            End If
            _statementFullBalanceAvailable = statementTotals.IsComplete
            _statementCompleteBranchText = SilaScopedAccountBalance.PrintBranchName(statementScope)
            ' When the totals are incomplete, the old amount stays in the field but is marked as
            ' unavailable.
            If _statementFullBalanceAvailable Then _statementFullBalance = statementTotals.Amount.Value
            ' The old tables are disposed before the new ones replace them.
            If _statementFullCurrencyTotals IsNot Nothing Then _statementFullCurrencyTotals.Dispose()
            _statementFullCurrencyTotals = statementTotals.Currencies
            _statementBranchCondition = NativeConditionDetailsBranch
            _statementAuthorityIdentity = statementAuthorityIdentity
            If _statementCurrencyTotals IsNot Nothing Then _statementCurrencyTotals.Dispose()
            ' The copy gives the field a table of its own, separate from the DataSet.
            _statementCurrencyTotals = TempData.Tables(statementCurrencyQueryIndex).Copy
            ' The source connection and the three exact balances are kept for later use by other
            ' handlers.
            _numberSearchSource = reportConnection
            _numberBefore = TreeMelsavelBeforenumber
            _numberPeriod = TreeMelsavelBetweennumber
            _numberFinal = TreeMojamAmalyatnumber
            ' The invoice detail keys are read before binding, and then checked once more against
            ' the search version.
            Dim detailKeysTable As DataTable =
                Await ReadFatoraDetailKeysAsync(statementTable)
            If searchStart <> _searchVersion OrElse MyBase.IsDisposed Then Return
            BindStatementWithFatoraDetails(statementTable, detailKeysTable)


            ' The numeric helper columns stay in the data for calculation but are hidden from the
            ' view.
            VelratoNumberOutputOnly.HideAliases(
    GridView1,
    "__Number_ma",
    "__Number_da",
    "__Number_Melsavel"
)
            ' Focus moves to the last row, which holds the closing running balance.
            If GridView1.RowCount > 0 Then
                Dim LastRowIndex As Integer = GridView1.RowCount - 1
                GridView1.FocusedRowHandle = LastRowIndex
                GridView1.SelectRow(LastRowIndex)
            End If

            ' One metadata pass touches every column; skip it on very large statements (column widths stay driven by user/default).
            If statementTable.Rows.Count <= ReportGridAutoLayoutRowLimit Then GridView1.BestFitColumns()

            ' The closing balance comes from the final-balance query, which ignores the date
            ' range, not from the running loop.
            TreeMelsavel.Text = OBJ.ToDec(TreeMojamAmalyat, "n3")

            BtnPrint.Select()

            TelvaBex.SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Text & " ] للحساب: [ " & TreeName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            ' Storing the key only after success marks these filters as applied.
            _appliedSearchFilterKey = CurrentSearchFilterKey()
            ' When the details toggle is on, invoice rows are expanded after binding.
            If ChShowFatoraDetails.IsOn Then Await ExpandAllFatoraRowsAsync()
        Catch ex As Exception
            ' The wait form is closed before the error dialog, so the dialog is not hidden behind
            ' it.
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطـأ في جلب حـركـة الحساب.",
        ex, NameOf(FrmTreeHaraka) & "." & NameOf(PerformSearchAsync), Me,
                        "خطـأ في جلب حـركـة الحساب" & vbCrLf & ex.Message, MessageBoxIcon.Error, "")
        Finally
            ' The inputs are restored on every exit, including the early Returns for stale
            ' searches.
            reportInputsLock?.Dispose()
            ' A newer search keeps the busy flag. Only the current one clears it.
            If searchStart = _searchVersion Then _searchBusy = False
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try
        End Try
        ' These lines are after End Try, so they run after a success, an error or Exit Try, but
        ' not after an early Return.
        BtnSearch.Enabled = True
        BtnPrint.Enabled = True
        BtnNew.Enabled = True
        BtnPrint2.Enabled = True
        ' The claims print button is enabled only in clinic mode and when the selected parent
        ' equals the node in TreeDr's TreeID_HospitalCompany.
        BtnPrintMotalaba.Enabled = If(HospitalColumns, SelectedTreeParentID = TreeDr("TreeID_HospitalCompany"), False)
    End Function


End Class
