' Prints a work order card. The click handler loads the order header, its item lines and its
' linked journal entries into one DataSet, then binds that DataSet to one of two report layouts
' chosen by a program setting. Each amount is queried twice: once as a formatted display string
' and once as a decimal(28,6) copy under a __Number_ name. The decimal copies let the
' number-format snapshot taken at the start redraw values and amounts in words from exact figures.
' The order ID, user, scope and input stamp are captured before the awaited balance read and
' checked again after it, so a print whose form changed in the meantime stops without output.
Imports System.ComponentModel
Imports DevExpress.Charts.Model
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.DataProcessing.InMemoryDataProcessor
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Blending
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json
Imports ZaldaTor.Core
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Diagnostics.Eventing.Reader
Imports System.Drawing.Text
Imports System.Net.Sockets
Imports System.Reflection.Emit
Imports System.Text.RegularExpressions
Imports Telegram.Bot.Types
Imports Telegram.Bot.Types.Payments
Imports Telegram.Bot.Types.ReplyMarkups
Imports DevExpress.XtraSplashScreen

Partial Public Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs validation, data loading, the post-await staleness checks and rendering, in that order.
    ''' Because this is an Async Sub the caller does not wait, so every value later compared for
    ''' staleness must be read before the first Await.
    ''' </summary>
    Private Async Sub BtnPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrint.Click

        ' RESULT: Print work order through validate -> snapshot -> render -> stale guard.

        Try
            ' ถ้าไม่ได้เลือกรายการให้ยกเลิก
            If OBJ.ToDec(GarmetraAmalID.Text) = 0 Then Exit Sub
            ' BillID, the user, the scope identity and the input stamp together identify this
            ' print request. They are compared against the live form after the balance read, to
            ' detect that the user moved to another order or edited fields meanwhile.
            Dim BillID As Long = OBJ.ToDec(GarmetraAmalID.Text)
            Dim CurrUser As Long = OBJ.ToDec(User)
            Dim ScopeIdentity As String = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
            Dim requestedInputStamp As String = WorkOrderPrintInputStamp()
            ' The currency ID is passed as both currency arguments of the balance read, and the
            ' currency name is passed on to the balance output block.
            Dim currencyID As Long = SysCurrID
            Dim currencyName As Object = SysCurrName

            Dim connString As String = OBJ.SQLconn.ConnectionString
            ' Number-format settings are captured once here, so every value and amount in words on
            ' this print uses the same settings even if they change while the report is built.
            Dim printNumberSnapshot = VelratoNumberFormat.Capture(connString)

            ' CREATE TABLE REPORT
            Dim ds As New System.Data.DataSet

            ' SELECT MASTER TABLE
            Dim List As String = "SELECT *, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, (SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName  FROM TblGarmetraAmal a LEFT JOIN TblItem b ON a.ItemID=b.ItemID " &
            " WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND DocumentType=7777"
            ' Header query for table Dt. It returns the work order row (DocumentType 7777 in
            ' TblGarmetraAmal) with item columns from a LEFT JOIN, so a header without a matching
            ' item still yields its row. TreeName, TreeCostName and ProjectName come from
            ' correlated subqueries.
            Dim da = New SqlClient.SqlDataAdapter(List, connString)

            '''''''''''''''''''''''''''''''
            ' GET NAW SNAD
            Dim SQl_FilterGarmetraAmal As String = "" : Dim SQl_FilterGarmetraAmal1 As String = ""
            ' The early exit guarantees the ID is nonzero here, so both filters are always added:
            ' invoice movements tied to this order with GarmetraAmalHarakaType=0. The z-alias
            ' filter serves the correlated subqueries and the a-alias filter serves the Dt1 outer
            ' query.
            If OBJ.ToDec(GarmetraAmalID.Text) <> 0 Then
                SQl_FilterGarmetraAmal &= " AND Z.GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND z.GarmetraAmalHarakaType=0 "
                SQl_FilterGarmetraAmal1 &= " And a.GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND a.GarmetraAmalHarakaType=0 "
            End If

            ' Shared FROM clause for the correlated subqueries. Invoice lines are joined to their
            ' invoice on both FatoraID and DocumentType; joining on the ID alone would pair lines
            ' with invoices of other document types that share the number.
            Dim FromTblFatoraHaraka As String = "From TblFatoraHaraka y JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType ) "

            ' Two groups of sheet types drive the totals. Value from the first group (TblSheet
            ' DocumentType 15 or 1) is added and value from the second group (16 or 3) is
            ' subtracted. Quantity spans both groups as SUM(KmiaPay) minus SUM(KmiaShra).
            Dim DT_GarmetraAmal_Sul_Hr As String = "z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=15 OR DocumentType=1)"
            Dim __Amar_Sul_Ta As String = "z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=16 OR DocumentType=3)"

            '####################################################
            ' الكمية :
            Dim SQL_Sum_Kmia As String = "(SELECT ISNULL(CONVERT(DECIMAL, SUM(KmiaPay)-SUM(KmiaShra)),0) " & FromTblFatoraHaraka &
                "WHERE y.ItemID=b.ItemID AND z.Del<>1 AND (" &
                DT_GarmetraAmal_Sul_Hr & " OR " & __Amar_Sul_Ta & ") AND z.DocumentWait<>1 " & SQl_FilterGarmetraAmal & " )"
            '####################################################
            ' صافي الرصيد او المحول :
            Dim SQL_Sum_CurrSar_1 As String = "(SELECT ISNULL(CONVERT(DECIMAL, SUM(Sar*FatoraKmia)),0) " & FromTblFatoraHaraka &
                "WHERE y.ItemID=b.ItemID AND z.Del<>1 AND (" &
                DT_GarmetraAmal_Sul_Hr & ") AND z.DocumentWait<>1 " & SQl_FilterGarmetraAmal & " )"

            ' Value of the second group for the same item, computed per line as Sar times
            ' FatoraKmia. The item's net value is SQL_Sum_CurrSar_1 minus this. Like the other
            ' subqueries, it skips invoices with Del=1 or DocumentWait=1.
            Dim SQL_Sum_CurrSar_2 As String = "(SELECT ISNULL(CONVERT(DECIMAL, SUM(Sar*FatoraKmia)),0) " & FromTblFatoraHaraka &
                "WHERE y.ItemID=b.ItemID AND z.Del<>1 AND (" &
                __Amar_Sul_Ta & ") AND z.DocumentWait<>1 " & SQl_FilterGarmetraAmal & " )"

            ' المجموع (المحول) في آخر المستند بعد الاضافي والخصم
            Dim CurrFatoraTotal_1 As String = "(SELECT ISNULL(CONVERT(DECIMAL, SUM(Sar*FatoraKmia)),0) " & FromTblFatoraHaraka &
                "WHERE z.Del<>1 AND (" &
                DT_GarmetraAmal_Sul_Hr & ") AND z.DocumentWait<>1 " & SQl_FilterGarmetraAmal & " )"

            ' CurrFatoraTotal_1 and _2 lack the y.ItemID=b.ItemID condition, so they total the
            ' whole order rather than the row's item. Every Dt1 row therefore carries the same
            ' CurrFatoraTotal, which is why only row 0 is read later.
            Dim CurrFatoraTotal_2 As String = "(SELECT ISNULL(CONVERT(DECIMAL, SUM(Sar*FatoraKmia)),0) " & FromTblFatoraHaraka &
                "WHERE z.Del<>1 AND (" &
                __Amar_Sul_Ta & ") AND z.DocumentWait<>1 " & SQl_FilterGarmetraAmal & " )"

            '####################################################
            ' الكمية، السعر، الاجمالي والمجموع :
            Dim ColumnsTxt As String = ",FORMAT(" & SQL_Sum_Kmia & ", '0.000') AS Kmia" &
                " ,FORMAT((( " & SQL_Sum_CurrSar_1 & " - " & SQL_Sum_CurrSar_2 & " ) / CASE WHEN " & SQL_Sum_Kmia & "=0 THEN 1 ELSE " & SQL_Sum_Kmia & " END), 'n3') AS CurrSar" &
                " ,FORMAT(( " & SQL_Sum_CurrSar_1 & " - " & SQL_Sum_CurrSar_2 & " ), 'n3') AS Sum" &
                " ,FORMAT(( " & CurrFatoraTotal_1 & " - " & CurrFatoraTotal_2 & " ), 'n3') AS CurrFatoraTotal"

            ' The same expressions are repeated as decimal(28,6) under __Number_ names, because
            ' the display columns above are FORMAT strings. Worked CurrSar: first-group value 500,
            ' second-group value 100 and net quantity 20 give (500-100)/20 = 20. With a net
            ' quantity of 0 the CASE divides by 1, so CurrSar shows the net value 400 and no
            ' divide-by-zero error is raised.
            ColumnsTxt = ColumnsTxt & ",CAST(" & SQL_Sum_Kmia & " AS decimal(28,6)) AS __Number_Kmia" &
                ",CAST(((" & SQL_Sum_CurrSar_1 & "-" & SQL_Sum_CurrSar_2 & ")/CASE WHEN " & SQL_Sum_Kmia & "=0 THEN 1 ELSE " & SQL_Sum_Kmia & " END) AS decimal(28,6)) AS __Number_CurrSar" &
                ",CAST((" & SQL_Sum_CurrSar_1 & "-" & SQL_Sum_CurrSar_2 & ") AS decimal(28,6)) AS __Number_Sum" &
                ",CAST((" & CurrFatoraTotal_1 & "-" & CurrFatoraTotal_2 & ") AS decimal(28,6)) AS __Number_CurrFatoraTotal"

            ' SELECT DETAIL TABLE DT1 ####################
            List = "SELECT TreeID, b.ItemID, c.ItemName, (SELECT UnitName FROM TblUnity WHERE ItemID=b.ItemID AND UnitDefult=1) AS UnitName " & ColumnsTxt & " ,(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName " &
            " FROM TblFatora a JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType ) JOIN TblItem c ON b.ItemID=c.ItemID JOIN TblUnity d ON b.UnitID=d.UnitID " &
            "  WHERE a.Del<>1 AND a.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=15 OR DocumentType=1)  AND a.DocumentWait<>1 " & SQl_FilterGarmetraAmal1 &
            " GROUP BY TreeID, b.ItemID, c.ItemName"

            ' Dt1 item lines come only from first-group invoices tied to this order with
            ' HarakaType 0, grouped per TreeID and item. Their Kmia, CurrSar and Sum columns still
            ' net both groups, because the correlated subqueries filter by item and order, not by
            ' the outer invoice.
            Dim da1 = New SqlClient.SqlDataAdapter(List, connString)

            ' SELECT DETAIL TABLE DT2 ####################
            Dim da2 = New SqlClient.SqlDataAdapter("SELECT * FROM TblQaidNo a JOIN TblQaid b ON a.QaidID=b.QaidID " &
                " JOIN TblTree c ON b.TreeID=c.TreeID JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE b.DocumentWait<>1 AND b.Del<>1 AND  ma=0 " &
                "AND b.QaidID IN (SELECT QaidID FROM TblQaid WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND GarmetraAmalHarakaType=1)", connString)

            ' SumMa totals ma over every journal line linked to the order with HarakaType 1, not
            ' only the ma=0 lines that Dt2 lists. An aggregate without GROUP BY returns exactly
            ' one row, so Rows(0) exists even when nothing matches.
            Dim SumMa As Object = Nothing
            Dim SumMaTable = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(
                "SELECT FORMAT(SUM(ma), 'n3') AS SumMa, SUM(ma) AS __Number_SumMa " &
                "FROM TblQaidNo a JOIN TblQaid b ON a.QaidID=b.QaidID " &
                " JOIN TblTree c ON b.TreeID=c.TreeID JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE b.DocumentWait<>1 AND b.Del<>1 AND b.GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND b.GarmetraAmalHarakaType=1", 30, connString, Nothing)
            ' SumMa keeps the display value for the report parameter, while __SumMa keeps the
            ' exact decimal for amounts in words and the number snapshot. SumMa2 below repeats
            ' this for HarakaType 2.
            SumMa = OBJ.ToDec(SumMaTable.Rows(0)("SumMa"))
            Dim __SumMa As Decimal = VelratoNumberOutputOnly.DecimalField(SumMaTable.Rows(0), "__Number_SumMa")

            ' SELECT DETAIL TABLE DT3 ####################
            Dim da3 = New SqlClient.SqlDataAdapter("SELECT * FROM TblQaidNo a JOIN TblQaid b ON a.QaidID=b.QaidID " &
                " JOIN TblTree c ON b.TreeID=c.TreeID JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE b.DocumentWait<>1 AND b.Del<>1 AND  ma=0 " &
                "AND b.QaidID IN (SELECT QaidID FROM TblQaid WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND GarmetraAmalHarakaType=2)", connString)

            Dim SumMa2 As Object = Nothing
            Dim SumMa2Table = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(
                "SELECT FORMAT(SUM(ma), 'n3') AS SumMa, SUM(ma) AS __Number_SumMa " &
                "FROM TblQaidNo a JOIN TblQaid b ON a.QaidID=b.QaidID " &
                " JOIN TblTree c ON b.TreeID=c.TreeID JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE b.DocumentWait<>1 AND b.Del<>1 AND b.GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND b.GarmetraAmalHarakaType=2", 30, connString, Nothing)
            SumMa2 = OBJ.ToDec(SumMa2Table.Rows(0)("SumMa"))
            Dim __SumMa2 As Decimal = VelratoNumberOutputOnly.DecimalField(SumMa2Table.Rows(0), "__Number_SumMa")


            ' MelsavelFirest is the same total for journal entries with HarakaType 3. Unlike types
            ' 1 and 2, it has no detail table, only the total.
            Dim MelsavelFirestTable = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(
                "SELECT FORMAT(SUM(ma), 'n3') AS SumMa, SUM(ma) AS __Number_SumMa " &
                "FROM TblQaidNo a JOIN TblQaid b ON a.QaidID=b.QaidID " &
                " JOIN TblTree c ON b.TreeID=c.TreeID JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE b.DocumentWait<>1 AND b.Del<>1 AND b.GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND b.GarmetraAmalHarakaType=3", 30, connString, Nothing)
            Dim MelsavelFirest As Object = OBJ.ToDec(MelsavelFirestTable.Rows(0)("SumMa"))
            Dim __MelsavelFirest As Decimal = VelratoNumberOutputOnly.DecimalField(MelsavelFirestTable.Rows(0), "__Number_SumMa")

            ' Each adapter opens and closes its own connection from connString. Dt, Dt1, Dt2 and
            ' Dt3 are the names the code below reads the tables by, so renaming one breaks those
            ' lookups.
            da.Fill(ds, "Dt") : da1.Fill(ds, "Dt1") : da2.Fill(ds, "Dt2") : da3.Fill(ds, "Dt3")

            ' Only a single header row lets printing continue. Zero rows, from an unknown ID or
            ' another DocumentType, end the handler without output.
            If ds.Tables("Dt").Rows.Count = 1 Then

                Dim AccountTreeID As Long = OBJ.ToDec(ds.Tables("Dt").Rows(0).Item("TreeID"))
                ' The balance is read for the header's account in the system currency. This Await
                ' is the point where the form can change under the handler.
                Dim printBalance = Await SilaScopedAccountBalance.ReadCurrentAsync(connString, AccountTreeID, currencyID, currencyID)
                ' After the await, the print is dropped silently if the edit frame no longer
                ' matches the captured order, user and scope, or if the input stamp has changed
                ' since it was taken.
                If Not IsWorkOrderEditFrameCurrent(BillID, connString, CurrUser, ScopeIdentity) OrElse requestedInputStamp <> WorkOrderPrintInputStamp() Then Exit Sub
                ' A second gate checks whether this snapshot, including the header's account, may
                ' be printed. It receives the original stamp so the check refers to the same
                ' inputs.
                If Not WorkOrderPrintSnapshotAllowed(BillID, AccountTreeID, connString, CurrUser, ScopeIdentity, requestedInputStamp) Then Exit Sub
                ' When the header's account differs from the account shown on the form, the
                ' balance is discarded. It is then hidden later instead of a balance for another
                ' account being printed.
                If AccountTreeID <> CLng(OBJ.ToDec(TreeID.Text)) Then printBalance = Nothing

                ' TOTAL FROM Dt1
                Dim SumFatoraGen As Double = 0
                ' SumFatoraGen stays 0 when Dt1 is empty; otherwise row 0 is enough, since
                ' CurrFatoraTotal covers the whole order.
                If Not IsNothing(ds.Tables("Dt1")) AndAlso ds.Tables("Dt1").Rows.Count > 0 Then
                    SumFatoraGen = OBJ.ToDec(ds.Tables("Dt1").Rows(0)("CurrFatoraTotal"))
                End If

                ' Failing to show the wait form must not stop printing, so any exception from it
                ' is ignored.
                Try
                    SplashScreenManager.ShowDefaultWaitForm()
                Catch ex As Exception
                End Try

                '' BEGIN PRINT ########################################
                Dim settings As New System.Drawing.Printing.PrinterSettings()
                Dim printer As String = settings.PrinterName

                ' SystemEdit_PelteZa selects the layout: 0 gives RptGarmetraAmal and 1 gives
                ' RptGarmetraAmal_PelteZa. Any other value prints nothing but still reaches the
                ' wait-form close at the end.
                If ProgDr.Item("SystemEdit_PelteZa") = 0 Then
                    Dim rpt As New RptGarmetraAmal() : rpt.DataSource = ds ' REPORT
                    Dim FatoraTitel As String = "" : Dim FatoraSubTitel As String = "" : Dim Adress As String = ""
                    Dim FatoraTitel_2 As String = "" : Dim FatoraSubTitel_2 As String = "" : Dim Adress_2 As String = "" : Dim Note As String = "" : Dim LogoSetting As String = ""
                    ' Branch header texts stay as empty strings when no branch row is returned, so
                    ' the parameters below are always assigned.
                    Dim dt As DataTable = VelratoBranchInfoProvider.ReadInfo(BranchID.Text)
                    If Not IsNothing(dt) Then
                        If dt.Rows.Count() > 0 Then
                            FatoraTitel = dt.Rows(0)("Titel").ToString() : FatoraSubTitel = dt.Rows(0)("SubTitel").ToString() : Adress = dt.Rows(0)("Adress").ToString()
                            FatoraTitel_2 = dt.Rows(0)("Titel_2").ToString() : FatoraSubTitel_2 = dt.Rows(0)("SubTitel_2").ToString() : Adress_2 = dt.Rows(0)("Adress_2").ToString()
                            Note = dt.Rows(0)("Note").ToString()
                            ' LogoSetting stores the ToDec result as a string, so it is empty only
                            ' when no branch row was read.
                            LogoSetting = OBJ.ToDec(dt.Rows(0)("LogoSetting"))
                        End If
                    End If
                    rpt.Logo.ImageUrl = Application.StartupPath & "\rsc\" & VelratoBranchInfoProvider.LogoFile(BranchID.Text)
                    rpt.Parameters("FatoraTitel").Value = FatoraTitel
                    rpt.Parameters("FatoraSubTitel").Value = FatoraSubTitel
                    rpt.Parameters("Adress").Value = Adress
                    rpt.Parameters("FatoraTitel_2").Value = FatoraTitel_2
                    rpt.Parameters("FatoraSubTitel_2").Value = FatoraSubTitel_2
                    rpt.Parameters("Adress_2").Value = Adress_2
                    rpt.Parameters("Note").Value = Note
                    ' An empty value keeps the layout's own alignment. Values 0, 1 and 2 pick
                    ' centre, right and left, and any other number also keeps the layout's
                    ' alignment.
                    If LogoSetting = "" Then
                    ElseIf LogoSetting = 0 Then
                        rpt.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
                    ElseIf LogoSetting = 1 Then
                        rpt.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleRight
                    ElseIf LogoSetting = 2 Then
                        rpt.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleLeft
                    End If

                    rpt.Parameters("ReportTitel").Value = "بطـاقـة أمـر عـمـــــل"

                    rpt.Parameters("UserName").Value = UserCaption
                    rpt.Parameters("TreeName").Value = TreeName.Text : rpt.Parameters("AmarAmalNote").Value = AmarAmalNote.Text.Trim() : rpt.Parameters("ItemName").Value = ItemName.Text.Trim() : rpt.Parameters("UnitName").Value = UnitName.Text.Trim() : rpt.Parameters("AsasAltahmel").Value = AsasAltahmel.Text.Trim()
                    rpt.Parameters("GarmetraAmalTahmelValue").Value = OBJ.ToDec(GarmetraAmalTahmelValue.Text, "n3") : rpt.Parameters("AltahmelQema").Value = OBJ.ToDec(AltahmelQema.Text, "n3")

                    rpt.Parameters("MelsavelFirest").Value = MelsavelFirest

                    ' These amounts in words come from the display columns. They are rebuilt from
                    ' exact decimals further down when the snapshot overrides amount formatting.
                    rpt.Parameters("CharTotal").Value = OBJ.NumericStrings(SumFatoraGen, SysCurrName, "جزء")
                    rpt.Parameters("SumMa").Value = SumMa : rpt.Parameters("CharTotal_2").Value = OBJ.NumericStrings(SumMa, SysCurrName, "جزء")
                    rpt.Parameters("SumMa2").Value = SumMa2 : rpt.Parameters("CharTotal_3").Value = OBJ.NumericStrings(SumMa2, SysCurrName, "جزء")

                    ' SelectedIndex 0 labels the extra costs as manufacturing, and any other index
                    ' labels them as services. Index 1 also hides the item table further down.
                    If GarmetraAmalType.SelectedIndex = 0 Then
                        rpt.XrLabelGarmetraAmalExtraCost.Text = "تكاليف الصنع الإضافية :"
                    Else
                        rpt.XrLabelGarmetraAmalExtraCost.Text = "تكاليف الخدمات الإضافية :"
                    End If

                    Dim MobileNum As String = ""
                    ' The phone text gets two leading line breaks so it starts on its own
                    ' paragraph, and the literal '+218' prefix is replaced by '0'.
                    If Not MobileNo.Text = "" Then
                        MobileNum = vbCrLf & vbCrLf & "رقـم الـهـــاتـــف : " & MobileNo.Text.Replace("+218", "0")
                    End If

                    ' printBalance may already be Nothing here because of the account check above.
                    ' Hiding an unavailable balance happens only later, after Prepare.
                    ApplyWorkOrderBranchBalanceOutput(rpt, printBalance, currencyName, MobileNum)

                    ' Each detail band is hidden when its table is empty, so an order without item
                    ' lines or journal entries prints without empty sections.
                    If ds.Tables("Dt1").Rows.Count = 0 Then
                        rpt.DetailReport1.Visible = False
                    End If
                    If ds.Tables("Dt2").Rows.Count = 0 Then
                        rpt.DetailReport2.Visible = False
                    End If
                    If ds.Tables("Dt3").Rows.Count = 0 Then
                        rpt.DetailReport3.Visible = False
                    End If
                    ' IF GARMETRA AMAL KHADMA = HIDE ALL NAW SNAD
                    If GarmetraAmalType.SelectedIndex = 1 Then
                        ' Hiding XrTableItem for index 1 applies on top of the Dt1 band check, so
                        ' a services order shows no item table even when item lines exist.
                        rpt.XrTableItem.Visible = False
                    End If
                    ' PAGE SETE
                    If Not IsNothing(UserDr) Then
                        ' A5 portrait with 20-unit side margins applies only when a user row is
                        ' loaded and PaperType is 1; otherwise the layout's own paper settings
                        ' stay.
                        If OBJ.ToDec(ProgDr.Item("PaperType")) = 1 Then
                            rpt.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5 : rpt.Landscape = False : rpt.PrintingSystem.Document.AutoFitToPagesWidth = 1
                            rpt.Margins.Right = 20 : rpt.Margins.Left = 20
                        End If
                    End If

                    rpt.DisplayName = "أمر عمل رقـم " + GarmetraAmalID.Text

                    ' FrmReport is shared: these fields and the viewer source are overwritten on
                    ' every print, so they must be set before ShowDialog.
                    FrmReport.DocumentTitel = "أمر عمل رقـم " : FrmReport.DocumentNo = GarmetraAmalID.Text : FrmReport.HesabNum = TreeID.Text : FrmReport.reciver_number = MobileNo.Text

                    ' Exact decimals are keyed by report parameter name with ordinal comparison
                    ' and handed to Prepare together with the snapshot. The keys must match the
                    ' parameter names exactly, including case.
                    Dim printValues = New Dictionary(Of String, Decimal)(StringComparer.Ordinal) From {
                        {"MelsavelFirest", __MelsavelFirest},
                        {"SumMa", __SumMa},
                        {"SumMa2", __SumMa2},
                        {"AltahmelQema", OBJ.ToDec(AltahmelQema.Text)},
                        {"GarmetraAmalTahmelValue", OBJ.ToDec(GarmetraAmalTahmelValue.Text)}
                    }
                    ' When the snapshot defines an amount format, the three amount-in-words
                    ' parameters are rebuilt from exact decimals, with OBJ.NumericStrings passed
                    ' in as the converter.
                    If printNumberSnapshot.GetOverride(VelratoNumberKind.Amount) IsNot Nothing Then
                        ' Assigning Nothing to a Decimal gives 0, so an order without Dt1 rows
                        ' spells out zero, the same as SumFatoraGen.
                        Dim amountCapture As Decimal = Nothing
                        If ds.Tables("Dt1").Rows.Count > 0 Then amountCapture = VelratoNumberOutputOnly.DecimalField(ds.Tables("Dt1").Rows(0), "__Number_CurrFatoraTotal")
                        rpt.Parameters("CharTotal").Value = VelratoNumberDisplayHooks.AmountWords(printNumberSnapshot, amountCapture, SysCurrName, "جزء", Function(v As Decimal, c As String, p As String) OBJ.NumericStrings(v, c, p))
                        rpt.Parameters("CharTotal_2").Value = VelratoNumberDisplayHooks.AmountWords(printNumberSnapshot, __SumMa, SysCurrName, "جزء", Function(v As Decimal, c As String, p As String) OBJ.NumericStrings(v, c, p))
                        rpt.Parameters("CharTotal_3").Value = VelratoNumberDisplayHooks.AmountWords(printNumberSnapshot, __SumMa2, SysCurrName, "جزء", Function(v As Decimal, c As String, p As String) OBJ.NumericStrings(v, c, p))
                    End If
                    ' Prepare and the state mark run after all parameters are filled. The balance
                    ' is hidden last, when it is missing or IsCurrent reports it stale; that check
                    ' is made at render time, not at read time.
                    VelratoNumberOutputOnly.Prepare(rpt, printNumberSnapshot, printValues, Nothing)
                    VelratoDocumentStateMark.ApplyToReport(rpt, Me)
                    If printBalance Is Nothing OrElse Not SilaScopedAccountBalance.IsCurrent(printBalance) Then VelratoCustomerPrintFields.HideUnavailableBalance(rpt)

                    ' CreateDocument builds the pages before the viewer receives the report, and
                    ' ShowDialog then blocks until the viewer closes.
                    rpt.CreateDocument()
                    FrmReport.docViewer.DocumentSource = rpt
                    FrmReport.docViewer.Refresh()

                    FrmReport.ShowDialog()

                ElseIf ProgDr.Item("SystemEdit_PelteZa") = 1 Then

                    ' Repeats the steps of the first layout with RptGarmetraAmal_PelteZa. Any
                    ' change to parameters, band hiding or the number hooks must be made in both
                    ' branches to keep the two prints consistent.
                    Dim rpt As New RptGarmetraAmal_PelteZa() : rpt.DataSource = ds ' REPORT
                    Dim FatoraTitel As String = "" : Dim FatoraSubTitel As String = "" : Dim Adress As String = ""
                    Dim FatoraTitel_2 As String = "" : Dim FatoraSubTitel_2 As String = "" : Dim Adress_2 As String = "" : Dim Note As String = "" : Dim LogoSetting As String = ""
                    Dim dt As DataTable = VelratoBranchInfoProvider.ReadInfo(BranchID.Text)
                    If Not IsNothing(dt) Then
                        If dt.Rows.Count() > 0 Then
                            FatoraTitel = dt.Rows(0)("Titel").ToString() : FatoraSubTitel = dt.Rows(0)("SubTitel").ToString() : Adress = dt.Rows(0)("Adress").ToString()
                            FatoraTitel_2 = dt.Rows(0)("Titel_2").ToString() : FatoraSubTitel_2 = dt.Rows(0)("SubTitel_2").ToString() : Adress_2 = dt.Rows(0)("Adress_2").ToString()
                            Note = dt.Rows(0)("Note").ToString()
                            LogoSetting = OBJ.ToDec(dt.Rows(0)("LogoSetting"))
                        End If
                    End If
                    rpt.Logo.ImageUrl = Application.StartupPath & "\rsc\" & VelratoBranchInfoProvider.LogoFile(BranchID.Text)
                    rpt.Parameters("FatoraTitel").Value = FatoraTitel
                    rpt.Parameters("FatoraSubTitel").Value = FatoraSubTitel
                    rpt.Parameters("Adress").Value = Adress
                    rpt.Parameters("FatoraTitel_2").Value = FatoraTitel_2
                    rpt.Parameters("FatoraSubTitel_2").Value = FatoraSubTitel_2
                    rpt.Parameters("Adress_2").Value = Adress_2
                    rpt.Parameters("Note").Value = Note
                    If LogoSetting = "" Then
                    ElseIf LogoSetting = 0 Then
                        rpt.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
                    ElseIf LogoSetting = 1 Then
                        rpt.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleRight
                    ElseIf LogoSetting = 2 Then
                        rpt.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleLeft
                    End If

                    rpt.Parameters("ReportTitel").Value = "بطـاقـة أمـر عـمـــــل"

                    rpt.Parameters("UserName").Value = UserCaption
                    rpt.Parameters("TreeName").Value = TreeName.Text : rpt.Parameters("AmarAmalNote").Value = AmarAmalNote.Text.Trim() : rpt.Parameters("ItemName").Value = ItemName.Text.Trim() : rpt.Parameters("UnitName").Value = UnitName.Text.Trim() : rpt.Parameters("AsasAltahmel").Value = AsasAltahmel.Text.Trim()
                    rpt.Parameters("GarmetraAmalTahmelValue").Value = OBJ.ToDec(GarmetraAmalTahmelValue.Text, "n3") : rpt.Parameters("AltahmelQema").Value = OBJ.ToDec(AltahmelQema.Text, "n3")

                    rpt.Parameters("MelsavelFirest").Value = MelsavelFirest

                    ' As in the first layout, these amounts in words are replaced when the
                    ' snapshot carries an amount override.
                    rpt.Parameters("CharTotal").Value = OBJ.NumericStrings(SumFatoraGen, SysCurrName, "جزء")
                    rpt.Parameters("SumMa").Value = SumMa : rpt.Parameters("CharTotal_2").Value = OBJ.NumericStrings(SumMa, SysCurrName, "جزء")
                    rpt.Parameters("SumMa2").Value = SumMa2 : rpt.Parameters("CharTotal_3").Value = OBJ.NumericStrings(SumMa2, SysCurrName, "جزء")

                    If GarmetraAmalType.SelectedIndex = 0 Then
                        rpt.XrLabelGarmetraAmalExtraCost.Text = "تكاليف الصنع الإضافية :"
                    Else
                        rpt.XrLabelGarmetraAmalExtraCost.Text = "تكاليف الخدمات الإضافية :"
                    End If

                    Dim MobileNum As String = ""
                    If Not MobileNo.Text = "" Then
                        MobileNum = vbCrLf & vbCrLf & "رقـم الـهـــاتـــف : " & MobileNo.Text.Replace("+218", "0")
                    End If

                    ' The balance output receives the same possibly-Nothing balance and the same
                    ' phone text as in the first layout.
                    ApplyWorkOrderBranchBalanceOutput(rpt, printBalance, currencyName, MobileNum)

                    If ds.Tables("Dt1").Rows.Count = 0 Then
                        rpt.DetailReport1.Visible = False
                    End If
                    If ds.Tables("Dt2").Rows.Count = 0 Then
                        rpt.DetailReport2.Visible = False
                    End If
                    If ds.Tables("Dt3").Rows.Count = 0 Then
                        rpt.DetailReport3.Visible = False
                    End If
                    ' IF GARMETRA AMAL KHADMA = HIDE ALL NAW SNAD
                    If GarmetraAmalType.SelectedIndex = 1 Then
                        rpt.XrTableItem.Visible = False
                    End If
                    ' PAGE SETE
                    If Not IsNothing(UserDr) Then
                        ' The paper rule matches the first layout: A5 only with a loaded user row
                        ' and PaperType 1.
                        If OBJ.ToDec(ProgDr.Item("PaperType")) = 1 Then
                            rpt.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5 : rpt.Landscape = False : rpt.PrintingSystem.Document.AutoFitToPagesWidth = 1
                            rpt.Margins.Right = 20 : rpt.Margins.Left = 20
                        End If
                    End If

                    rpt.DisplayName = "أمر عمل رقـم " + GarmetraAmalID.Text

                    FrmReport.DocumentTitel = "أمر عمل رقـم " : FrmReport.DocumentNo = GarmetraAmalID.Text : FrmReport.HesabNum = TreeID.Text : FrmReport.reciver_number = MobileNo.Text

                    Dim printValues = New Dictionary(Of String, Decimal)(StringComparer.Ordinal) From {
                        {"MelsavelFirest", __MelsavelFirest},
                        {"SumMa", __SumMa},
                        {"SumMa2", __SumMa2},
                        {"AltahmelQema", OBJ.ToDec(AltahmelQema.Text)},
                        {"GarmetraAmalTahmelValue", OBJ.ToDec(GarmetraAmalTahmelValue.Text)}
                    }
                    ' The override rebuild here uses the same exact decimals as in the first
                    ' layout, so both layouts spell out identical amounts.
                    If printNumberSnapshot.GetOverride(VelratoNumberKind.Amount) IsNot Nothing Then
                        Dim amountCapture As Decimal = Nothing
                        If ds.Tables("Dt1").Rows.Count > 0 Then amountCapture = VelratoNumberOutputOnly.DecimalField(ds.Tables("Dt1").Rows(0), "__Number_CurrFatoraTotal")
                        rpt.Parameters("CharTotal").Value = VelratoNumberDisplayHooks.AmountWords(printNumberSnapshot, amountCapture, SysCurrName, "جزء", Function(v As Decimal, c As String, p As String) OBJ.NumericStrings(v, c, p))
                        rpt.Parameters("CharTotal_2").Value = VelratoNumberDisplayHooks.AmountWords(printNumberSnapshot, __SumMa, SysCurrName, "جزء", Function(v As Decimal, c As String, p As String) OBJ.NumericStrings(v, c, p))
                        rpt.Parameters("CharTotal_3").Value = VelratoNumberDisplayHooks.AmountWords(printNumberSnapshot, __SumMa2, SysCurrName, "جزء", Function(v As Decimal, c As String, p As String) OBJ.NumericStrings(v, c, p))
                    End If
                    VelratoNumberOutputOnly.Prepare(rpt, printNumberSnapshot, printValues, Nothing)
                    VelratoDocumentStateMark.ApplyToReport(rpt, Me)
                    ' The staleness check on the balance runs after Prepare here as well, so a
                    ' balance that went stale during rendering is still hidden.
                    If printBalance Is Nothing OrElse Not SilaScopedAccountBalance.IsCurrent(printBalance) Then VelratoCustomerPrintFields.HideUnavailableBalance(rpt)

                    rpt.CreateDocument()
                    FrmReport.docViewer.DocumentSource = rpt
                    FrmReport.docViewer.Refresh()

                    ' The dialog is modal, so the wait-form close after the Try runs only once
                    ' this viewer is dismissed.
                    FrmReport.ShowDialog()

                End If
                '' END PRINT ########################################
            Else
                ' With no header row or more than one, nothing is shown. The wait form was never
                ' opened on this path.
                Exit Sub
            End If
        Catch ex As Exception
            ' Any failure in loading, the checks or rendering is reported with a fixed Arabic
            ' message, the exception and this handler's name as context.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmal.BtnPrint_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            Exit Sub
        End Try

        Try
            ' Reached after the viewer closes or after an unmatched layout setting. Exceptions
            ' from closing are ignored, like those from showing it.
            SplashScreenManager.CloseDefaultWaitForm()
        Catch ex As Exception
        End Try
    End Sub

End Class
