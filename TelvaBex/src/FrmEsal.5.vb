' Form helpers that load names, balances and contact details for the receipt screen from cached or
' direct read-only queries, and record the currency-difference settlement when a receipt is saved.
' Each lookup helper treats an id that converts to zero as empty and returns or clears without
' querying. LoadHospitalEnterNoAccount chains the pieces: it resolves an admission number to an
' account, fills the detail account fields through GetTreeDisplayName, then refreshes balances and
' contact info. The settlement routine reads the currency, rate and account ids already on the
' form, so it depends on those controls being filled first.
Imports TelvaBex.TelvaBexModule.A_NAMER_CURENCY
Imports TelvaBex.TelvaBexModule.A_NAMER_CURENCY.NumberToCurrency
Imports TelvaBex.TelvaBexModule.A_NAMER
Imports TelvaBex.TelvaBexModule
Imports System.Math
Imports System.Text.Json
Imports System.Net.Http
Imports Newtonsoft.Json
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors

Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Function GetEsalSheetsByDocumentType(ByVal docTypeValue As Long, ByVal sheetQuery As String) As DataTable
        ' The cache key joins the document type and the extra filter text, so each distinct filter
        ' is cached separately. Deleted sheets are always excluded.
        Return VelratoReadOnlyDataLoader.GetCachedDataTable("FrmEsal.SheetsByDocumentType|" & CStr(docTypeValue) & "|" & sheetQuery,
                                                         "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & docTypeValue & sheetQuery,
                                                         30)
    End Function

    Private Function GetStaticTreeCostName(ByVal treeCostId As Object) As String
        Dim id = OBJ.ToDec(treeCostId)
        If id = 0 Then Return ""
        ' Each id gets its own cache key, so repeated lookups of the same cost centre reuse one
        ' result.
        Return Convert.ToString(VelratoReadOnlyDataLoader.GetCachedScalar("Static.TreeCostName|" & id,
                                                           "SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & id, 30))
    End Function

    Private Function GetStaticCurrencyName(ByVal currencyId As Object) As String
        Dim id = OBJ.ToDec(currencyId)
        If id = 0 Then Return ""
        Return Convert.ToString(VelratoReadOnlyDataLoader.GetCachedScalar("Static.CurrName|" & id,
                                                           "SELECT CurrName FROM TblCurrency WHERE CurrID=" & id, 30))
    End Function

    Private Function GetStaticSheetName(ByVal sheetId As Object) As String
        Dim id = OBJ.ToDec(sheetId)
        If id = 0 Then Return ""
        Return Convert.ToString(VelratoReadOnlyDataLoader.GetCachedScalar("Static.SheetName|" & id,
                                                           "SELECT SheetName FROM TblSheet WHERE SheetID=" & id, 30))
    End Function

    Private Function GetTreeDisplayName(ByVal treeId As Object, Optional ByVal includeTreeNum As Boolean = True) As String
        Dim id = OBJ.ToDec(treeId)
        If id = 0 Then Return ""

        If includeTreeNum Then
            ' This path goes through ExecuteScalar rather than a cached call, so every call runs
            ' the query. With TreeNum 12 and TreeName "Cash" the text passed on is "12-Cash".
            Dim fullTreeName = Convert.ToString(VelratoReadOnlyDataLoader.ExecuteScalar("SELECT (CONVERT(nvarchar, TreeNum) + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & id, 30))
            Return VelratoPartyLinkService.AccountDisplayName(OBJ.SQLconn.ConnectionString, CLng(id), fullTreeName)
        Else
            Dim baseTreeName = Convert.ToString(VelratoReadOnlyDataLoader.ExecuteScalar("SELECT TreeName FROM TblTree WHERE TreeID=" & id, 30))
            Return VelratoPartyLinkService.AccountDisplayName(OBJ.SQLconn.ConnectionString, CLng(id), baseTreeName)
        End If
    End Function

    Private Function HospitalAdmissionLinkAllowed() As Boolean
        If Not VelratoModuleAccessService.ScopeAvailable("Hospital") Then Return False
        ' Both the Hospital scope and the permission are required. An unassigned permission counts
        ' as denied here.
        Return SilaPermissionEvaluator.Evaluate("hospital.admission.access", allowByDefaultWhenNotAssigned:=False).ExecuteAllowed
    End Function

    Private Sub LoadHospitalEnterNoAccount()
        ' The guards run before any query, so a hidden hospital group or a blank or zero admission
        ' number does nothing.
        If Not HospitalAdmissionLinkAllowed() Then Exit Sub
        If Not GroupHospital.Visible Then Exit Sub

        Dim EnterNoVal = OBJ.ToDec(EnterNo.Text)
        If EnterNoVal = 0 Then Exit Sub

        ' Only the first non-deleted admission row matching the number is used, along with its
        ' patient's TreeID.
        Dim SQL = "SELECT TOP(1) s.SickNo, s.TreeID FROM TblEwa e JOIN TblSick s ON e.SickNo=s.SickNo WHERE e.EnterNo=" & EnterNoVal & " AND e.Del<>1 ORDER BY e.EnterNo DESC"
        Dim DT = OBJ.GetDataTable(SQL)
        If IsNothing(DT) OrElse DT.Rows.Count = 0 Then
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم مـلـف الـدخـول", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim treeId = OBJ.ToDec(DT.Rows(0)("TreeID"))
        ' A patient with no linked account leaves the form unchanged and shows no message.
        If treeId = 0 Then Exit Sub

        TreeID_da.Text = treeId
        TreeName_da.Text = GetTreeDisplayName(TreeID_da.Text)

        If OBJ.ToDec(CurrID.Text) = SysCurrID Then
            TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
        Else
            TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
        End If
        ' Balances and contact details are loaded from the id just written to TreeID_da, so that
        ' field must be set first.
        RefreshReceiptCurrencyBalances(CLng(OBJ.ToDec(TreeID_da.Text)))
        ApplyTreeContactInfo(TreeID_da.Text)

        ' Moves focus to the amount field with its text selected, ready for entry.
        CurrEsalAlQema.Select()
        CurrEsalAlQema.SelectAll()
    End Sub

    Private Sub ApplyTreeContactInfo(ByVal treeId As Object)
        Dim id = OBJ.ToDec(treeId)
        ' A zero id clears the mobile and limit fields so that values from a previous account
        ' don't stay on screen.
        If id = 0 Then
            MobileNo.Text = ""
            CustomerMaxMelsavel.Text = ""
            Exit Sub
        End If

        ' The leading zero of the mobile number is dropped and the country code is prepended:
        ' ContCode "44" with MobileNo "0123" gives "44123". CustomerMaxMelsavel comes from the
        ' non-deleted group link with the highest CustomerGroupID.
        Dim dt = VelratoReadOnlyDataLoader.ExecuteDataTable(
            "SELECT TOP(1) ISNULL(ContCode, N'') + CASE WHEN LEFT(ISNULL(MobileNo, N''), 1) = '0' THEN SUBSTRING(ISNULL(MobileNo, N''), 2, LEN(ISNULL(MobileNo, N'')) - 1) ELSE ISNULL(MobileNo, N'') END AS MobileNo, " &
            "(SELECT CustomerMaxMelsavel FROM TblCustomerGroup WHERE CustomerGroupID=(SELECT TOP(1) CustomerGroupID FROM TblCustomerGroupTree WHERE TreeID=" & id &
            " AND Del<>1 ORDER BY CustomerGroupID DESC)) AS CustomerMaxMelsavel " &
            "FROM TblTree WHERE TreeID=" & id, 30)

        ' If the account row is missing, both fields are cleared just as they are for a zero id.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            MobileNo.Text = ""
            CustomerMaxMelsavel.Text = ""
            Exit Sub
        End If

        MobileNo.Text = Convert.ToString(dt.Rows(0)("MobileNo"))
        CustomerMaxMelsavel.Text = Convert.ToString(dt.Rows(0)("CustomerMaxMelsavel"))
    End Sub

    Private Function SaveReceiptCurrencyDifferenceSettlementByCost() As String
        ' Without the form access named in the call, nothing is settled and an empty message is
        ' returned.
        If Not GlobalVariables.FormAccess("تعدد العملات", False) Then Return ""

        ' Settlement only applies to a receipt in a foreign currency. An unset currency or the
        ' system currency returns an empty string.
        If OBJ.ToDec(CurrID.Text) = 0 OrElse OBJ.ToDec(CurrID.Text) = OBJ.ToDec(SysCurrID) Then Return ""

        Dim msg As String = ""
        Dim EnterNote = ""
        ' The admission number is added to the note only for form types 8 and 12.
        If FormType_Number = 8 OrElse FormType_Number = 12 Then
            EnterNote = ", EnterNo=" & OBJ.ToDec(EnterNo.Text)
        End If

        Dim treeIds As New List(Of Long)
        Dim mainTreeId As Long = OBJ.ToDec(TreeID_ma.Text)
        Dim detailTreeId As Long = OBJ.ToDec(TreeID_da.Text)
        ' The main and detail accounts are each settled once. If both are 5, only one call is
        ' made, and a zero id is skipped.
        If mainTreeId <> 0 AndAlso Not treeIds.Contains(mainTreeId) Then treeIds.Add(mainTreeId)
        If detailTreeId <> 0 AndAlso Not treeIds.Contains(detailTreeId) Then treeIds.Add(detailTreeId)

        For Each GetTreeId As Long In treeIds
            Dim ResultDiff = AddReceiptCurrencyDifferenceSettlementByCost(
            CLng(OBJ.ToDec(QaidID.Text)),
            CLng(DocumentType_Sheet),
            CLng(OBJ.ToDec(EsalID.Text)),
            GetTreeId,
            CLng(OBJ.ToDec(CurrID.Text)),
            CDec(OBJ.ToDec(CurrSarf.Text)),
            CLng(OBJ.ToDec(GarmetraAmalID.Text)),
            EsalNote.Text.Trim(),
            EnterNote
            )
            ' Non-empty results are collected on separate lines. The final Trim removes the
            ' leading newline, so no results give an empty string.
            If ResultDiff.Trim() <> "" Then
                msg &= vbNewLine & ResultDiff
            End If
        Next GetTreeId

        Return msg.Trim()
    End Function
End Class
