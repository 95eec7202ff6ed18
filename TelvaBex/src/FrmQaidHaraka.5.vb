' Builds a SQL filter from the form's sheet, account, cost centre, project, branch, date,
' currency, pending and deleted inputs, runs one read-only query joining TblQaidNo and TblQaid,
' and binds the result to the report grid. The handler first moves itself onto the UI thread, then
' opens a query scope on the report shell. That scope is committed only after the grid is bound,
' and disposed afterwards whether or not the load failed. The toolbar buttons are disabled during
' the await and re-enabled at the end.
Imports Bunifu.Framework.UI
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraReports.UI
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq

Partial Public Class FrmQaidHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click
        ' When raised off the UI thread, the handler reposts itself through BeginInvoke and
        ' returns, so the code below always touches controls from the UI thread.
        If InvokeRequired Then
            BeginInvoke(Sub() BtnSearch_Click(sender, e))
            Exit Sub
        End If

        EnsureReportShell()
        Dim scope = _shell.BeginQuery()
        Try
            Dim WhereStr As String = ""
            If TelvaBexModule.OBJ.ToDec(SheetID.Text) <> 0 Then
                ' A sheet not allowed for the workspace is cleared from both inputs and falls back
                ' to the workspace sheet filter, the same filter used when no sheet is entered.
                If Not IsWorkspaceSheetAllowed(CInt(TelvaBexModule.OBJ.ToDec(SheetID.Text))) Then
                    SheetID.Text = String.Empty
                    SheetName.Text = String.Empty
                    WhereStr += BuildWorkspaceSheetFilter("b.DocumentType")
                Else
                    WhereStr &= " AND b.DocumentType=" & TelvaBexModule.OBJ.ToDec(SheetID.Text)
                End If
            Else
                WhereStr += BuildWorkspaceSheetFilter("b.DocumentType")
            End If
            If TelvaBexModule.OBJ.ToDec(TreeID.Text) <> 0 Then
                WhereStr &= " AND TreeID=" & TelvaBexModule.OBJ.ToDec(TreeID.Text)
            End If
            If TelvaBexModule.OBJ.ToDec(TreeCostID.Text) <> 0 Then
                WhereStr &= " AND TreeCostID=" & TelvaBexModule.OBJ.ToDec(TreeCostID.Text)
            End If
            WhereStr += SilaDimensionTags.ProjectCondition("b.ProjectID", ProjectID.Text)
            WhereStr += VelratoBranchScope.ReportFilter("b.BranchID", BranchID.Text)
            ' The date range is applied only when both dates are set; BETWEEN includes both end
            ' days.
            If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
                WhereStr &= " AND a.DocumentDate BETWEEN '" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & Format(ToDate.EditValue, "yyyy-MM-dd") & "' "
            End If

            ' The pending toggle is exclusive: on shows only DocumentWait=1 rows, off shows only
            ' the others.
            If ChWaitHarakaOnly.IsOn Then
                WhereStr += " AND b.DocumentWait=1"
            Else
                WhereStr += " AND b.DocumentWait<>1"
            End If

            Dim whereSt As String = ""
            Dim DefCurr As String = ""

            ' With no currency, ma and da come from the base amounts; with a currency, Currma and
            ' Currda are aliased to the same names and rows are limited to that currency, so the
            ' grid columns never change. FORMAT with n3 returns them as text with three decimals.
            If TelvaBexModule.OBJ.ToDec(CurrID.Text) = 0 Then
                DefCurr = " FORMAT(ma, 'n3') AS ma, FORMAT(da, 'n3') AS da, "
            ElseIf TelvaBexModule.OBJ.ToDec(CurrID.Text) <> 0 Then
                DefCurr = " FORMAT(Currma, 'n3') AS ma, FORMAT(Currda, 'n3') AS da, "
                whereSt = " AND b.CurrID=" & TelvaBexModule.OBJ.ToDec(CurrID.Text)
            End If
            If TelvaBexModule.OBJ.ToDec(GarmetraAmalID.Text) <> 0 Then
                WhereStr &= " AND GarmetraAmalID=" & TelvaBexModule.OBJ.ToDec(GarmetraAmalID.Text)
            End If

            ' As with pending, deleted rows are either excluded or shown alone, never mixed.
            If ShowDeleted.IsOn = False Then
                WhereStr = WhereStr + " AND b.Del<>1"
            Else
                If ShowDeleted.IsOn = True Then WhereStr = WhereStr + " AND b.Del=1"
            End If
            ' Disabling these buttons stops a second search or a print while the query is
            ' awaiting.
            BtnSearch.Enabled = False
            BtnPrint.Enabled = False
            BtnNew.Enabled = False
            BtnGroupPrint.Enabled = False
            BtnSetAsDon.Enabled = False
            BtnSetAsNotDon.Enabled = False

            Dim dimensionSelect As String = ""
            If SilaReportDimensions.ProjectsVisible() Then
                dimensionSelect += "(SELECT ProjectName FROM TblProject WHERE ProjectID=b.ProjectID) AS ProjectName, "
            End If
            If SilaReportDimensions.BranchesVisible() Then
                dimensionSelect += "(SELECT BranchName FROM TblBranch WHERE BranchID=b.BranchID) AS BranchName, "
            End If

            ' WHERE a.QaidID=a.QaidID is always true, so every filter fragment can begin with AND.
            Dim Dts As DataTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(
                "SELECT " & DefCurr & "  *, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=b.TreeID) AS TreeName, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=(SELECT TreeParentID FROM TblTree WHERE TreeID=b.TreeID)) AS TreeParentName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=b.TreeCostID) AS TreeCostName, " & dimensionSelect & "(SELECT CurrName FROM TblCurrency WHERE CurrID=b.CurrID) AS CurrName, (SELECT DocumentType FROM TblSheet WHERE SheetID=b.DocumentType) AS FormType_Number, (SELECT SheetName FROM TblSheet WHERE SheetID=b.DocumentType) AS DocumentTypeName, Melsavel='0.000' FROM TblQaidNo a JOIN TblQaid b On (a.QaidID=b.QaidID) WHERE a.QaidID=a.QaidID " & WhereStr & whereSt & " ORDER BY a.QaidID ", 30, Nothing)

            BindReportGrid(Dts)
            ' Committing after BindReportGrid means a failed load reaches Dispose below without a
            ' commit.
            scope.Commit()

            BtnPrint.Select()
            SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Text & " ]  عند الساعة: " & Now & " ")

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطـأ في جلب حـركـة الحساب.", ex, "FrmQaidHaraka.BtnSearch_Click", Me, "خطـأ في جلب حـركـة الحساب" & vbCrLf & ex.Message, MessageBoxIcon.Hand, "")
        End Try
        ' Runs after both the success path and the catch, so the scope is released and the buttons
        ' come back even after an error.
        scope.Dispose()
        BtnSearch.Enabled = True
        BtnPrint.Enabled = True
        BtnNew.Enabled = True
        BtnGroupPrint.Enabled = True
        BtnSetAsDon.Enabled = True
        BtnSetAsNotDon.Enabled = True
    End Sub

End Class
