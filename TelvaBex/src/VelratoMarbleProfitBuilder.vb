''' <summary>سطور ربح النشاط جاهزة للطباعة (من البائع أو المدير فقط).</summary>
Public NotInheritable Class VelratoMarbleProfit

    ''' <summary>
    ''' The column order Caption, Amount, IsTotal matters because the builder adds rows positionally
    ''' as (caption, amount, isTotal).
    ''' </summary>
    Public Sub New()
        Rows.Columns.Add("Caption", GetType(String))
        Rows.Columns.Add("Amount", GetType(Decimal))
        Rows.Columns.Add("IsTotal", GetType(Boolean))
    End Sub

    Public Property Title As String = "أرباح النشاط"
    ''' <summary>
    ''' One table per instance, declared read-only; the constructor gives it its three columns
    ''' before any rows are added.
    ''' </summary>
    Public ReadOnly Property Rows As New DataTable("MarbleProfitRows")

End Class

''' <summary>يبني سطور الربح من ملخص العملية.</summary>
Public NotInheritable Class VelratoMarbleProfitBuilder

    Public Const ServiceRevenueCaption As String = "إيراد المصنعيات (بعد الخصم)"
    Public Const WagesCaption As String = "أجور الفنيين"
    Public Const ServiceProfitCaption As String = "ربح المصنعيات"
    Public Const MaterialProfitCaption As String = "ربح الرخام (البيع − التكلفة)"
    Public Const WasteCaption As String = "الهدر"
    Public Const CommissionCaption As String = "عمولة المندوب"
    Public Const NetProfitCaption As String = "صافي ربح النشاط"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each amount is rounded before use, so every printed row agrees with the totals built from
    ''' it. Example: revenue 100, wages 40 gives service profit 60; with material net 500 and cost
    ''' 350 (profit 150), waste 10 and commission 5, the net row is 60 + 150 − 10 − 5 = 195.
    ''' </summary>
    Public Shared Function Build(serviceNet As Decimal, wages As Decimal, withMaterial As Boolean,
                                 materialNet As Decimal, materialCost As Decimal,
                                 waste As Decimal, commission As Decimal,
                                 isReturn As Boolean, estimated As Boolean) As VelratoMarbleProfit
        Dim result As New VelratoMarbleProfit()
        result.Title = "أرباح النشاط" + If(isReturn, " — مرتجع", "") _
            + If(estimated, " — تقديري قبل الاعتماد", "")

        ' Rounds to three decimals with midpoint away from zero, so 1.2345 becomes 1.235 rather
        ' than the banker's 1.234.
        Dim round As Func(Of Decimal, Decimal) =
            Function(value As Decimal) As Decimal
                Return Decimal.Round(value, 3, MidpointRounding.AwayFromZero)
            End Function

        Dim revenue = round(serviceNet)
        Dim wagesR = round(wages)
        Dim svcProfit = revenue - wagesR
        result.Rows.Rows.Add(ServiceRevenueCaption, revenue, False)
        result.Rows.Rows.Add(WagesCaption, wagesR, False)
        ' When withMaterial is False, this is the only total row and no net row is produced.
        result.Rows.Rows.Add(ServiceProfitCaption, svcProfit, True)

        If withMaterial Then
            ' The difference is rounded, not each operand: 10.0004 − 5.0002 = 5.0002, which gives
            ' 5.000.
            Dim materialProfit = round(materialNet - materialCost)
            Dim wasteR = round(waste)
            Dim commissionR = round(commission)
            result.Rows.Rows.Add(MaterialProfitCaption, materialProfit, False)
            ' Zero waste or commission gets no row, but it still enters the net below as zero.
            If wasteR <> 0D Then result.Rows.Rows.Add(WasteCaption, wasteR, False)
            If commissionR <> 0D Then result.Rows.Rows.Add(CommissionCaption, commissionR, False)
            result.Rows.Rows.Add(NetProfitCaption, svcProfit + materialProfit - wasteR - commissionR, True)
        End If
        Return result
    End Function

End Class
