' Builds T-SQL fragments, mostly OUTER APPLY clauses, that compute invoice-level and per-line
' profit in base currency. Profit is sales times CurrSarf minus posted cost, commissions and
' discount, and also minus posted marble labor when the marble schema exists. Callers splice the
' returned text into larger queries, so every alias argument goes through ValidateAlias and is
' then inserted as-is. BuildCommissionApply must come before BuildInvoiceMarginApply in a FROM
' clause, because the margin text reads the commission alias's columns. The line allocator spreads
' header sales, general commission and discount over lines by weight, and puts the rounding
' residue on one line so that line sums match the header.
Imports System.Globalization

''' <summary>
''' Holds only shared members; the private constructor prevents instances.
''' </summary>
Public NotInheritable Class VelratoInvoiceProfitCalculationService

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True only when OBJ is set and the marble schema is reported available on its connection.
    ''' Every marble term and exclusion below depends on this, so when it is false marble labor is
    ''' neither subtracted nor excluded.
    ''' </summary>
    Private Shared Function IncludeMarbleCosts() As Boolean
        Return OBJ IsNot Nothing AndAlso SilaMarbleRuntime.SchemaAvailable(OBJ.SQLconn.ConnectionString)
    End Function

    ''' <summary>
    ''' Returns a scalar SQL sum of WageBase from marble operations, plus cut wages once that schema
    ''' is ready. Only rows whose accrual is posted, with both sides undeleted, are counted, and
    ''' ISNULL turns "no rows" into 0. With lineAlias the sums narrow to rows tied to that line's
    ''' IDNumber; otherwise they cover the whole invoice.
    ''' </summary>
    Private Shared Function MarbleLaborSum(invoiceAlias As String, Optional lineAlias As String = Nothing) As String
        ValidateAlias(invoiceAlias, "invoiceAlias")
        If lineAlias IsNot Nothing Then ValidateAlias(lineAlias, "lineAlias")
        Dim operationSuffix As String = If(lineAlias Is Nothing, String.Empty, " AND mo.InvoiceLineID=" & lineAlias & ".IDNumber")
        Dim operationCostSql As String =
            "ISNULL((SELECT SUM(mo.WageBase) " &
            "FROM dbo.TblMarbleOperation mo " &
            "JOIN dbo.TblMarbleAccrual ma ON ma.FatoraID=mo.FatoraID AND ma.DocumentType=mo.DocumentType " &
            "WHERE mo.FatoraID=" & invoiceAlias & ".FatoraID AND mo.DocumentType=" & invoiceAlias & ".DocumentType " &
            "AND mo.Del=0 AND ma.Del=0 AND ma.Posted=1" & operationSuffix & "),0)"
        ' The single-term result is one ISNULL call, so it needs no extra parentheses when a
        ' caller prefixes a minus sign or a comma.
        If OBJ Is Nothing OrElse Not SilaMarbleFactoryService.CutWageSchemaReady(OBJ.SQLconn.ConnectionString) Then Return operationCostSql
        Dim materialSuffix As String = If(lineAlias Is Nothing, String.Empty, " AND cw.MaterialLineID=" & lineAlias & ".IDNumber")
        Dim cutWageCostSql As String =
            "ISNULL((SELECT SUM(cw.WageBase) " &
            "FROM dbo.TblMarbleCutWage cw " &
            "JOIN dbo.TblMarbleAccrual cma ON cma.FatoraID=cw.FatoraID AND cma.DocumentType=cw.DocumentType " &
            "WHERE cw.FatoraID=" & invoiceAlias & ".FatoraID AND cw.DocumentType=" & invoiceAlias & ".DocumentType " &
            "AND cw.Del=0 AND cma.Del=0 AND cma.Posted=1" & materialSuffix & "),0)"
        ' The parentheses make the leading minus added by the margin builders apply to both sums,
        ' not just the first.
        Return "(" & operationCostSql & "+" & cutWageCostSql & ")"
    End Function

    ''' <summary>
    ''' Invoice-wide commission apply with no line filter; the enclosing query reads TotalQema,
    ''' TotalBaseQema, GeneralBaseQema or UnallocatedDirectBaseQema through applyAlias.
    ''' </summary>
    Public Shared Function BuildCommissionApply(invoiceAlias As String, applyAlias As String) As String
        ValidateAlias(invoiceAlias, "invoiceAlias")
        ValidateAlias(applyAlias, "applyAlias")
        Return BuildCommissionApplyCore(invoiceAlias, applyAlias, Nothing)
    End Function

    Private Shared Function BuildCommissionApplyCore(invoiceAlias As String, applyAlias As String, lineAlias As String) As String
        ' A commission row is general when it is not tied to a line (FatoraHarakaID null or <=0),
        ' or when it has an ItemNisbaID and a percent value. General rows are spread over lines by
        ' weight instead of being charged to one line.
        Const GeneralFilter As String = "(ISNULL(N.FatoraHarakaID,0)<=0 OR (ISNULL(N.ItemNisbaID,0)>0 " &
                                       "AND CHARINDEX('%',LTRIM(RTRIM(N.NisbaQema)))>0))"
        ' For a single line, only non-general rows pointing at that line's IDNumber are kept, so a
        ' general row is never counted both directly and through its allocated share.
        Dim lineFilter As String = If(lineAlias Is Nothing, String.Empty,
                                          " AND N.FatoraHarakaID=" & lineAlias & ".IDNumber AND NOT " & GeneralFilter)
        ' A value containing '%' is a rate applied to the header's CurrFatoraAlsafy: '5%' on 200
        ' gives 200*5/100 = 10. Otherwise the trimmed text is the amount itself. Text that
        ' TRY_CONVERT cannot parse becomes 0 instead of failing the query.
        Const ValueExpression As String =
            "CASE WHEN CHARINDEX('%',LTRIM(RTRIM(N.NisbaQema)))>0 " &
            "THEN ISNULL(NH.CurrFatoraAlsafy,0)*" &
            "ISNULL(TRY_CONVERT(decimal(28,9),REPLACE(LTRIM(RTRIM(N.NisbaQema)),'%', '')),0)/100.0 " &
            "ELSE ISNULL(TRY_CONVERT(decimal(28,9),LTRIM(RTRIM(N.NisbaQema))),0) END"

        ' InvoiceQema stays in invoice currency, while BaseQema multiplies by the header's
        ' CurrSarf (1 when null), so 10 at rate 1.5 gives 15. IsOrphan flags direct rows whose
        ' line is missing, belongs to another invoice or is hidden; their base goes to
        ' UnallocatedDirectBaseQema. Each row is rounded to 4 places before summing. OUTER APPLY
        ' over SUM yields one row, all zeros when there are no commissions.
        Return " OUTER APPLY (SELECT CAST(ISNULL(SUM(C.InvoiceQema),0) AS decimal(28,4)) AS TotalQema, " &
               "CAST(ISNULL(SUM(C.BaseQema),0) AS decimal(28,4)) AS TotalBaseQema, " &
               "CAST(ISNULL(SUM(CASE WHEN C.IsGeneral=1 THEN C.BaseQema ELSE 0 END),0) AS decimal(28,4)) AS GeneralBaseQema, " &
               "CAST(ISNULL(SUM(CASE WHEN C.IsOrphan=1 THEN C.BaseQema ELSE 0 END),0) AS decimal(28,4)) AS UnallocatedDirectBaseQema FROM (" &
               "SELECT CAST(ROUND(" & ValueExpression & ",4) AS decimal(28,4)) AS InvoiceQema, " &
               "CAST(ROUND((" & ValueExpression & ")*ISNULL(NH.CurrSarf,1),4) AS decimal(28,4)) AS BaseQema, " &
               "CASE WHEN " & GeneralFilter & " THEN 1 ELSE 0 END AS IsGeneral, " &
               "CASE WHEN NOT " & GeneralFilter & " AND NOT EXISTS( " &
               "SELECT 1 FROM TblFatoraHaraka linkedLine WHERE linkedLine.IDNumber=N.FatoraHarakaID AND " &
               "linkedLine.FatoraID=N.FatoraID AND linkedLine.DocumentType=N.DocumentType AND " &
               "ISNULL(linkedLine.HideRow,0)<>1) THEN 1 ELSE 0 END AS IsOrphan FROM TblFatoraNisba N " &
               "JOIN TblFatora NH ON NH.FatoraID=N.FatoraID AND NH.DocumentType=N.DocumentType " &
               "WHERE N.FatoraID=" & invoiceAlias & ".FatoraID AND N.DocumentType=" &
               invoiceAlias & ".DocumentType" &
               lineFilter &
               " ) C) " & applyAlias
    End Function

    ''' <summary>
    ''' Header total converted to base currency, with a null total read as 0 and a null rate as 1,
    ''' rounded to 4 places.
    ''' </summary>
    Private Shared Function SalesBaseExpression(invoiceAlias As String) As String
        Return "CAST(ROUND(ISNULL(" & invoiceAlias & ".CurrFatoraTotal,0)*ISNULL(" & invoiceAlias &
               ".CurrSarf,1),4) AS decimal(28,4))"
    End Function

    ''' <summary>
    ''' When CurrFatoraAlkhasm is null the product is null, so COALESCE falls back to FatoraAlkhasm
    ''' unconverted, then to 0.
    ''' </summary>
    Private Shared Function DiscountBaseExpression(invoiceAlias As String) As String
        Return "CAST(ROUND(COALESCE(" & invoiceAlias & ".CurrFatoraAlkhasm*" &
               "ISNULL(" & invoiceAlias & ".CurrSarf,1)," &
               invoiceAlias & ".FatoraAlkhasm,0),4) AS decimal(28,4))"
    End Function

    ''' <summary>
    ''' Yields -1 when the document's sheet has DocumentType 3 or 4, and 1 otherwise, including when
    ''' no sheet matches. Multiplying by it flips the sign of margins and bases for those documents.
    ''' </summary>
    Private Shared Function DocumentSignExpression(invoiceAlias As String) As String
        Return "(CASE WHEN EXISTS(" &
               "SELECT 1 FROM TblSheet signSheet WHERE signSheet.SheetID=" & invoiceAlias &
               ".DocumentType AND signSheet.DocumentType IN (3,4)) THEN -1 ELSE 1 END)"
    End Function

    ''' <summary>
    ''' TotalMargin is sign × (sales − posted cost − commission base − discount), with marble labor
    ''' subtracted when enabled. For example, sales 1000, cost 600, commission 50 and discount 20
    ''' give 330, or -330 under sign -1.
    ''' </summary>
    Public Shared Function BuildInvoiceMarginApply(invoiceAlias As String,
                                                   applyAlias As String,
                                                   commissionAlias As String) As String
        ValidateAlias(invoiceAlias, "invoiceAlias")
        ValidateAlias(applyAlias, "applyAlias")
        ValidateAlias(commissionAlias, "commissionAlias")
        Dim discountBaseSql As String = DiscountBaseExpression(invoiceAlias)
        Dim documentSignSql As String = DocumentSignExpression(invoiceAlias)
        Dim laborCostSql As String = If(IncludeMarbleCosts(),
            "-" & MarbleLaborSum(invoiceAlias, Nothing), String.Empty)
        ' PostedCost sums InventoryCostTotal per visible line, falling back to Kmia×ItemCost, and
        ' rounds the total to 3 places. AllocationWeight is the sum of absolute converted line
        ' amounts. When that weight is zero (no visible lines, or all amounts zero), general
        ' commission plus discount minus sales cannot go to any line and is reported in
        ' UnallocatedBase, together with orphan commission.
        Return " OUTER APPLY (SELECT CAST(" & documentSignSql & "*(" & SalesBaseExpression(invoiceAlias) &
               "-ISNULL(lineTotals.PostedCost,0)-ISNULL(" & commissionAlias & ".TotalBaseQema,0)-" &
               discountBaseSql & ")" & laborCostSql & " AS decimal(28,4)) AS TotalMargin, " &
               "CAST(" & documentSignSql & "*(CASE WHEN ISNULL(lineTotals.AllocationWeight,0)=0 THEN " &
               "ISNULL(" & commissionAlias & ".GeneralBaseQema,0)+" & discountBaseSql & "-" &
               SalesBaseExpression(invoiceAlias) & " ELSE 0 END+ISNULL(" & commissionAlias &
               ".UnallocatedDirectBaseQema,0)) AS decimal(28,4)) AS UnallocatedBase FROM " &
               "(SELECT ROUND(SUM(COALESCE(profitLine.InventoryCostTotal," &
               "ISNULL(profitLine.Kmia,0)*ISNULL(profitLine.ItemCost,0))),3) AS PostedCost, " &
               "SUM(ABS(ISNULL(profitLine.[Sum],0)*ISNULL(profitLine.CurrSarf,1))) AS AllocationWeight FROM " &
               "TblFatoraHaraka profitLine WHERE profitLine.FatoraID=" & invoiceAlias &
               ".FatoraID AND profitLine.DocumentType=" & invoiceAlias &
               ".DocumentType AND ISNULL(profitLine.HideRow,0)<>1) lineTotals) " & applyAlias
    End Function

    ''' <summary>
    ''' Full allocation, including cost, both commission applies and marble labor.
    ''' </summary>
    Public Shared Function BuildLineAllocationApply(invoiceAlias As String,
                                                     lineAlias As String,
                                                     applyAlias As String) As String
        Return BuildLineAllocationApplyCore(invoiceAlias, lineAlias, applyAlias, True)
    End Function

    ''' <summary>
    ''' Sales-only variant: cost and commission columns are constant zero, and the commission
    ''' applies and marble terms are omitted, but discount is still allocated.
    ''' </summary>
    Public Shared Function BuildSalesLineAllocationApply(invoiceAlias As String,
                                                          lineAlias As String,
                                                          applyAlias As String) As String
        Return BuildLineAllocationApplyCore(invoiceAlias, lineAlias, applyAlias, False)
    End Function

    Private Shared Function BuildLineAllocationApplyCore(invoiceAlias As String,
                                                          lineAlias As String,
                                                          applyAlias As String,
                                                          includeCosts As Boolean) As String
        ValidateAlias(invoiceAlias, "invoiceAlias")
        ValidateAlias(lineAlias, "lineAlias")
        ValidateAlias(applyAlias, "applyAlias")
        ' Marble labor is computed only for the costed variant.
        Dim includeMarble As Boolean = includeCosts AndAlso IncludeMarbleCosts()
        Dim marbleColumnSql As String = If(includeMarble,
            "," & MarbleLaborSum("PH", "PL") & " AS MarbleLaborBase", String.Empty)
        Dim marbleSubtractionSql As String = If(includeMarble, "-F.MarbleLaborBase", String.Empty)
        ' Produces one row per visible line of the invoice, each carrying the header values.
        ' RawSalesBase converts with the header rate, but AllocationBasis uses the line's own
        ' CurrSarf and ABS, so negative lines still take a positive share. PC is the invoice-wide
        ' commission apply and DC the one filtered to PL.
        Dim primary As String =
            "SELECT PL.IDNumber, " &
            "CAST(ISNULL(PL.[Sum],0)*ISNULL(PH.CurrSarf,1) AS decimal(28,7)) AS RawSalesBase, " &
            "CAST(ABS(ISNULL(PL.[Sum],0)*ISNULL(PL.CurrSarf,1)) AS decimal(28,7)) AS AllocationBasis," &
            If(includeCosts,
               " CAST(COALESCE(PL.InventoryCostTotal,ISNULL(PL.Kmia,0)*ISNULL(PL.ItemCost,0)) " &
               "AS decimal(28,6))",
               " CAST(0 AS decimal(28,6))") &
            " AS RawCostBase," &
            SalesBaseExpression("PH") & " AS HeaderSalesBase," &
            If(includeCosts, " ISNULL(DC.TotalBaseQema,0)", " CAST(0 AS decimal(28,4))") &
            " AS DirectCommissionBase," &
            If(includeCosts, " ISNULL(PC.GeneralBaseQema,0)", " CAST(0 AS decimal(28,4))") &
            " AS GeneralCommissionBase," &
            If(includeCosts, " ISNULL(PC.UnallocatedDirectBaseQema,0)",
               " CAST(0 AS decimal(28,4))") &
            " AS OrphanCommissionBase," &
            DiscountBaseExpression("PH") & " AS HeaderDiscountBase," &
            DocumentSignExpression("PH") & " AS DocumentSign" & marbleColumnSql &
            " FROM TblFatora PH JOIN TblFatoraHaraka PL ON PL.FatoraID=PH.FatoraID AND " &
            "PL.DocumentType=PH.DocumentType" &
            If(includeCosts,
               BuildCommissionApplyCore("PH", "PC", Nothing) & BuildCommissionApplyCore("PH", "DC", "PL"),
               "") &
            " WHERE PH.FatoraID=" & invoiceAlias & ".FatoraID AND PH.DocumentType=" & invoiceAlias &
            ".DocumentType AND ISNULL(PL.HideRow,0)<>1"
        ' Window totals span all lines of the invoice. ResidualLineID is the highest IDNumber with
        ' a non-zero basis and absorbs rounding leftovers; CostResidualLineID does the same for
        ' lines with non-zero cost. Either is null when no line qualifies, and then no line
        ' receives that residue.
        Dim weighted As String = "SELECT R.*,SUM(R.AllocationBasis) OVER() AS AllocationWeight, " &
                                 "SUM(R.RawSalesBase) OVER() AS RawSalesTotal," &
                                 "ROUND(SUM(R.RawCostBase) OVER(),3) AS PostedCostTotal, " &
                                 "MAX(CASE WHEN R.AllocationBasis<>0 THEN R.IDNumber END) OVER() AS ResidualLineID, " &
                                 "MAX(CASE WHEN R.RawCostBase<>0 THEN R.IDNumber END) OVER() " &
                                 "AS CostResidualLineID FROM (" & primary & ") R"
        Dim rounded As String =
            "SELECT W.*,CAST(ISNULL(ROUND(W.RawSalesBase+(W.HeaderSalesBase-W.RawSalesTotal)*" &
            "(W.AllocationBasis/NULLIF(W.AllocationWeight,0)),4),0) AS decimal(28,4)) AS RoundedSales, " &
            "CAST(ROUND(W.RawCostBase,4) AS decimal(28,4)) AS RoundedCost, " &
            "CAST(ISNULL(ROUND(W.GeneralCommissionBase*(W.AllocationBasis/" &
            "NULLIF(W.AllocationWeight,0)),4),0) AS decimal(28,4)) AS RoundedCommission, " &
            "CAST(ISNULL(ROUND(W.HeaderDiscountBase*(W.AllocationBasis/" &
            "NULLIF(W.AllocationWeight,0)),4),0) AS decimal(28,4)) AS RoundedDiscount " &
            "FROM (" & weighted & ") W"
        ' The residue left after rounding is added to the residual line so line totals equal the
        ' header exactly: if rounded sales sum to 99.9999 against 100, that line gets +0.0001.
        ' Costs reconcile to PostedCostTotal, which uses the same 3-place rounding as
        ' BuildInvoiceMarginApply.
        Dim adjusted As String =
            "SELECT A.*,A.RoundedSales+CASE WHEN A.IDNumber=A.ResidualLineID THEN " &
            "A.HeaderSalesBase-SUM(A.RoundedSales) OVER() ELSE 0 END AS SalesBase, " &
            "A.RoundedCost+CASE WHEN A.IDNumber=A.CostResidualLineID THEN A.PostedCostTotal-" &
            "SUM(A.RoundedCost) OVER() ELSE 0 END AS CostBase, A.RoundedCommission+" &
            "CASE WHEN A.IDNumber=A.ResidualLineID THEN A.GeneralCommissionBase-" &
            "SUM(A.RoundedCommission) OVER() ELSE 0 END AS AllocatedCommission, " &
            "A.RoundedDiscount+CASE WHEN A.IDNumber=A.ResidualLineID THEN A.HeaderDiscountBase-" &
            "SUM(A.RoundedDiscount) OVER() ELSE 0 END AS AllocatedDiscount FROM (" & rounded & ") A"
        ' Keeps only the row for the outer line; a hidden line has no row, so every column comes
        ' back null. MarginBase is sales minus cost, direct and allocated commission and discount,
        ' multiplied by the document sign, with marble labor then subtracted when enabled.
        Return " OUTER APPLY (SELECT CAST(F.DocumentSign*F.SalesBase AS decimal(28,4)) AS SalesBase, " &
               "CAST(F.DocumentSign*F.CostBase AS decimal(28,4)) AS CostBase, " &
               "CAST(F.DocumentSign*(F.DirectCommissionBase+F.AllocatedCommission) AS decimal(28,4)) " &
               "AS CommissionBase, CAST(F.DocumentSign*F.AllocatedDiscount AS decimal(28,4)) " &
               "AS DiscountBase, CAST(F.DocumentSign*(F.SalesBase-F.CostBase-F.DirectCommissionBase-" &
               "F.AllocatedCommission-F.AllocatedDiscount)" & marbleSubtractionSql &
               " AS decimal(28,4)) AS MarginBase, CAST(F.DocumentSign*(CASE WHEN " &
               "F.AllocationWeight=0 THEN F.GeneralCommissionBase+F.HeaderDiscountBase-" &
               "F.HeaderSalesBase ELSE 0 END+F.OrphanCommissionBase) AS decimal(28,4)) AS " &
               "UnallocatedBase FROM (" & adjusted & ") F WHERE F.IDNumber=" &
               lineAlias & ".IDNumber) " & applyAlias
    End Function

    ''' <summary>
    ''' Scalar-subquery form of the line margin. The one-row seed table gives the OUTER APPLY
    ''' something to attach to, and the result is that line's MarginBase.
    ''' </summary>
    Public Shared Function BuildLineMarginExpression(invoiceAlias As String,
                                                     lineAlias As String,
                                                     commissionAlias As String) As String
        ValidateAlias(invoiceAlias, "invoiceAlias")
        ValidateAlias(lineAlias, "lineAlias")
        ValidateAlias(commissionAlias, "commissionAlias")
        Return "(SELECT allocatedMargin.MarginBase FROM (SELECT 1 AS seed)" &
               " profitSeed" &
               BuildLineAllocationApply(invoiceAlias, lineAlias, "allocatedMargin") &
               ")"
    End Function

    ''' <summary>
    ''' Returns a full query summing CurrFatoraAlkhasm over non-deleted, non-waiting invoices whose
    ''' sheet has DocumentType 1. headerQuery is appended verbatim after the WHERE conditions (null
    ''' as empty), so it is expected to begin with a connective such as AND. discountItemQuery sits
    ''' inside an EXISTS over lines bi and items ci, so an invoice counts if any of its lines meets
    ''' it.
    ''' </summary>
    Public Shared Function BuildInvoiceDiscountSql(headerQuery As String,
                                                   discountItemQuery As String) As String
        Dim itemExists As String = String.Empty
        If Not String.IsNullOrWhiteSpace(discountItemQuery) Then
            itemExists = " AND EXISTS (SELECT 1 " &
                         "FROM TblFatoraHaraka bi JOIN TblItem ci ON bi.ItemID=ci.ItemID " &
                         "WHERE bi.FatoraID=a.FatoraID AND bi.DocumentType=a.DocumentType " &
                         discountItemQuery & ")"
        End If
        Return "SELECT SUM(a.CurrFatoraAlkhasm) AS CurrFatoraAlkhasm " &
               "FROM TblFatora a WHERE a.Del<>1 AND a.DocumentWait<>1 AND " &
               "a.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=1) " &
               If(headerQuery, String.Empty) & itemExists
    End Function

    ''' <summary>
    ''' Returns NOT EXISTS conditions on journal rows under journalAlias. They drop rows of invoices
    ''' whose sheet DocumentType is 1 or 3 when the row's TreeID equals the sheet's
    ''' TreeID_MandobMasrof or TreeID_AlKhasmAlMasmoh account. NULLIF turns a zero sheet account
    ''' into null, so COALESCE falls back to the passed default. Defaults are formatted with the
    ''' invariant culture so they embed as plain digits.
    ''' </summary>
    Public Shared Function BuildPeriodExpenseExclusion(journalAlias As String,
                                                       defaultCommissionAccount As Long,
                                                       defaultDiscountAccount As Long) As String
        ValidateAlias(journalAlias, "journalAlias")
        Dim expenseAccountFilter As String =
            " AND NOT EXISTS(SELECT 1 FROM TblFatora expenseInvoice " &
            "JOIN TblSheet expenseSheet ON expenseSheet.SheetID=expenseInvoice.DocumentType " &
            "WHERE expenseInvoice.FatoraID=" & journalAlias & ".DocumentID AND " &
            "expenseInvoice.DocumentType=" & journalAlias & ".DocumentType AND " &
            "expenseSheet.DocumentType IN (1,3) AND (" & journalAlias &
            ".TreeID=COALESCE(NULLIF(expenseSheet.TreeID_MandobMasrof,0)," &
            defaultCommissionAccount.ToString(CultureInfo.InvariantCulture) & ") OR " &
            journalAlias & ".TreeID=COALESCE(NULLIF(expenseSheet.TreeID_AlKhasmAlMasmoh,0)," &
            defaultDiscountAccount.ToString(CultureInfo.InvariantCulture) & ")))"
        ' With marble enabled, journal rows whose QaidID belongs to a posted, undeleted marble
        ' accrual are dropped as well.
        If Not IncludeMarbleCosts() Then Return expenseAccountFilter
        Return expenseAccountFilter &
               " AND NOT EXISTS(SELECT 1 FROM dbo.TblMarbleAccrual ma " &
               "WHERE ma.QaidID=" & journalAlias & ".QaidID AND ma.Posted=1 AND ma.Del=0)"
    End Function

    ''' <summary>
    ''' Aliases are concatenated straight into SQL, so only letters, digits and underscore pass;
    ''' empty or whitespace input throws ArgumentException naming the parameter.
    ''' Char.IsLetterOrDigit also accepts non-ASCII letters.
    ''' </summary>
    Private Shared Sub ValidateAlias(value As String, parameterName As String)
        If String.IsNullOrWhiteSpace(value) Then
            Throw New ArgumentException("Invalid SQL alias.", parameterName)
        End If
        For Each character As Char In value
            If Not Char.IsLetterOrDigit(character) AndAlso character <> "_"c Then
                Throw New ArgumentException("Invalid SQL alias.", parameterName)
            End If
        Next
    End Sub

End Class
