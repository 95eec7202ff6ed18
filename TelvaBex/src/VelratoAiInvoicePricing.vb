' Prices one item line of an AI-built draft by calling three private shared members of
' SilaWebRequests through reflection, so the result follows the same rules the desktop invoice
' uses. DefaultUnit picks a unit when the user gave none. Resolve first validates the item and
' unit pair and fills in names and the service flag. It then derives the currency rate and the
' price type, and calls the markup, rounding and unit-price members inside a transaction that it
' rolls back. If a member is missing, data is missing or an exception occurs, the Line is still
' returned, with Price left as Nothing. Resolve returns Nothing only when the item and unit pair
' is invalid.
Imports System.Globalization

''' <summary>
''' تسعير سطر صنف في مسودة عبر الذكاء الاصطناعي — بنفس محرّك
''' <c>SilaWebRequests.DesktopUnitPrice</c> الذي يملأ السعر في عنصر الفاتورة:
''' يطبّق نوع السعر وهامش الربح والتقريب.
''' إن لم تتوافر قدرات المحرّك وقت التشغيل يعود السطر بدون سعر،
''' ويملأه المستخدم كما هو الحال في الواجهة.
''' </summary>
Friend NotInheritable Class VelratoAiInvoicePricing

    ' أعضاء المحرّك خاصة (NonPublic Static): نصل إليها بانعكاس ضيّق —
    ' فإن لم يتوافر أي عضو وقت التشغيل يُترك السعر فارغًا ليملأه المستخدم.
    Private Shared ReadOnly Flags As Reflection.BindingFlags =
        Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
    ''' <summary>
    ''' Each lookup runs once when the class is initialised and gives Nothing if the member is
    ''' absent. Resolve checks all three before it tries to price.
    ''' </summary>
    Private Shared ReadOnly UnitPriceMethod As Reflection.MethodInfo =
        GetType(SilaWebRequests).GetMethod("DesktopUnitPrice", Flags)
    Private Shared ReadOnly MarkupMethod As Reflection.MethodInfo =
        GetType(SilaWebRequests).GetMethod("BookMarkupOf", Flags)
    Private Shared ReadOnly RoundingMethod As Reflection.MethodInfo =
        GetType(SilaWebRequests).GetMethod("TaqreepOn", Flags)

    ''' <summary>
    ''' All members are Shared, and this private constructor blocks creating instances.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>وحدة الصنف الافتراضية إذا لم يذكرها المستخدم.</summary>
    Public Shared Function DefaultUnit(
            ByVal connectionString As String,
            ByVal itemId As Integer) As Integer
        ' Each call opens and disposes its own connection.
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            ' Only units with a positive UnitKmia qualify. A unit flagged as default comes first,
            ' then the smallest UnitKmia, then the lowest UnitID. Example: unit 5 (kmia 12) and
            ' unit 3 (kmia 1), neither flagged, gives 3. If unit 5 is flagged default, the result
            ' is 5.
            Dim v = VelratoStoreRepository.Scalar(
                cn, Nothing,
                "SELECT TOP(1) u.UnitID FROM dbo.TblUnity u WHERE u.ItemID=@i " &
                "AND u.UnitKmia>0 ORDER BY CASE WHEN ISNULL(u.UnitDefult,0)<>0 " &
                "THEN 0 ELSE 1 END, u.UnitKmia, u.UnitID", "@i", itemId)
            ' 0 means the item has no qualifying unit.
            Return If(v Is Nothing OrElse IsDBNull(v), 0,
                      Convert.ToInt32(v, CultureInfo.InvariantCulture))
        End Using
    End Function

    ''' <summary>
    ''' Result of Resolve. A nullable Price distinguishes "not computed" from a real zero price.
    ''' </summary>
    Friend NotInheritable Class Line
        Public Property UnitId As Integer
        Public Property UnitName As String = ""
        Public Property ItemName As String = ""
        ''' <summary>السعر المستخرج، أو Nothing إن لم يُحسب.</summary>
        Public Property Price As Decimal?
        ''' <summary>
        ''' True when the item's ItemType text, trimmed, equals "1".
        ''' </summary>
        Public Property IsService As Boolean
    End Class

    ''' <summary>
    ''' يحسب سعر سطر صنف بمنطق الفاتورة عبر محرّك
    ''' DesktopUnitPrice / BookMarkupOf / TaqreepOn.
    ''' </summary>
    Public Shared Function Resolve(
            ByVal connectionString As String,
            ByVal userNo As Long,
            ByVal documentType As Integer,
            ByVal sheetId As Long,
            ByVal accountId As Long,
            ByVal currencyId As Integer,
            ByVal itemId As Integer,
            ByVal unitId As Integer) As Line
        Dim line As New Line With {.UnitId = unitId}

        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()

            ' هوية السطر (وحدة منتمية للصنف، والصنف غير محذوف).
            Dim idt = VelratoStoreRepository.Table(
                cn, Nothing,
                "SELECT i.ItemName,ISNULL(i.ItemType,N'') ItemType," &
                "u.UnitName,u.UnitKmia,ISNULL(u.UnitSar,0) UnitSar," &
                "ISNULL(i.ItemSarJ,0) ItemSarJ,ISNULL(i.ItemSarJJ,0) ItemSarJJ," &
                "ISNULL(i.ItemCost,0) ItemCost " &
                "FROM dbo.TblItem i JOIN dbo.TblUnity u ON u.ItemID=i.ItemID " &
                "WHERE i.ItemID=@i AND u.UnitID=@u AND ISNULL(i.Del,0)=0 " &
                "AND u.UnitKmia>0",
                "@i", itemId, "@u", unitId)
            ' A wrong unit, a deleted item or a non-positive UnitKmia gives no rows, and Resolve
            ' returns Nothing instead of a Line.
            If idt.Rows.Count <> 1 Then Return Nothing
            Dim ir = idt.Rows(0)
            line.ItemName = Convert.ToString(ir("ItemName"),
                                             CultureInfo.InvariantCulture).Trim()
            line.UnitName = Convert.ToString(ir("UnitName"),
                                             CultureInfo.InvariantCulture).Trim()
            line.IsService =
                Convert.ToString(ir("ItemType"),
                                 CultureInfo.InvariantCulture).Trim() = "1"

            ' المحرّك غير جاهز وقت التشغيل: يُترك السعر فارغًا للمستخدم.
            If UnitPriceMethod Is Nothing OrElse
               MarkupMethod Is Nothing OrElse
               RoundingMethod Is Nothing Then Return line

            Try
                ' Early returns inside this Using dispose the transaction without committing it,
                ' and the normal path rolls it back explicitly. Nothing done during pricing is
                ' kept.
                Using tr = cn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
                    Dim user = SilaWebRequests.LoadUser(cn, tr, userNo,
                                                        connectionString)
                    ' ملف المستند.
                    Dim sht = VelratoStoreRepository.Table(
                        cn, tr,
                        "SELECT * FROM dbo.TblSheet WHERE SheetID=@s",
                        "@s", sheetId)
                    ' A missing sheet leaves the line unpriced.
                    If sht.Rows.Count <> 1 Then Return line
                    Dim sheet = sht.Rows(0)

                    Dim csv = VelratoStoreRepository.Scalar(
                        cn, tr, "SELECT ISNULL(CurrSarf,0) FROM dbo.TblCurrency " &
                        "WHERE CurrID=@c", "@c", currencyId)
                    ' The rate is 1 when the requested currency is the base currency of the
                    ' group-0 settings row. Otherwise it is that currency's CurrSarf, or 0 when
                    ' the value is missing.
                    Dim currencyPrice As Decimal =
                        If(Convert.ToInt32(VelratoStoreRepository.Scalar(
                               cn, tr, "SELECT TOP(1) ISNULL(CurrID,1) FROM " &
                               "dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 " &
                               "ORDER BY IDNumber"),
                               CultureInfo.InvariantCulture) = currencyId,
                           1D,
                           If(csv Is Nothing OrElse IsDBNull(csv), 0D,
                              Convert.ToDecimal(csv, CultureInfo.InvariantCulture)))
                    ' A zero or negative rate stops here, which also prevents dividing by zero in
                    ' the cost formula below.
                    If currencyPrice <= 0D Then Return line

                    ' المذكرة (نوع ١٠): التكلفة ÷ سعر صرف العملة × KMIA — بلا هامش.
                    If documentType = 10 Then
                        ' Example: ItemCost 30, rate 3.75 and UnitKmia 12 give 30 / 3.75 × 12 =
                        ' 96.000, rounded to 3 decimals, with no markup or engine call.
                        line.Price = Math.Round(
                            Convert.ToDecimal(ir("ItemCost"),
                                CultureInfo.InvariantCulture) / currencyPrice *
                            Convert.ToDecimal(ir("UnitKmia"),
                                CultureInfo.InvariantCulture), 3)
                        Return line
                    End If

                    ' مذكرة الجرد (نوع ٢٤): لا سعر للسطر.
                    If documentType = 24 Then Return line

                    ' نوع السعر: يبقى صفرًا لمستندات الشراء وبضاعة أول المدة.
                    Dim sarType As Integer = 0
                    ' Types 2, 4, 6 and 13 skip price-type selection and go straight to Compute
                    ' with sarType 0.
                    If documentType = 2 OrElse documentType = 4 OrElse
                       documentType = 6 OrElse documentType = 13 Then GoTo Compute
                    ' The sheet stores its price type 1-based, and 0 means unset.
                    Dim fatoraBased As Integer =
                        Convert.ToInt32(If(IsDBNull(sheet("FatoraSarType")), 0,
                                           sheet("FatoraSarType")),
                                        CultureInfo.InvariantCulture)
                    ' -1 means no customer group supplied a price type.
                    Dim accountBased As Integer = -1
                    If accountId > 0 Then
                        ' When the account belongs to several groups, the one with the highest
                        ' CustomerGroupID wins.
                        Dim pt = VelratoStoreRepository.Scalar(
                            cn, tr,
                            "SELECT TOP(1) g.FatoraSarType FROM dbo.TblCustomerGroupTree gt " &
                            "JOIN dbo.TblCustomerGroup g " &
                            "ON gt.CustomerGroupID=g.CustomerGroupID " &
                            "WHERE gt.TreeID=@a ORDER BY gt.CustomerGroupID DESC",
                            "@a", accountId)
                        If pt IsNot Nothing AndAlso Not IsDBNull(pt) Then
                            accountBased = Convert.ToInt32(pt, CultureInfo.InvariantCulture)
                        End If
                    End If
                    ' The sheet setting wins first. Types 15 and 16 then use the account group, or
                    ' 3 when there is none. Other types try the user's setting next and then the
                    ' account group, otherwise they keep 0. Example: sheet 0, type 1, user 2 gives
                    ' sarType 1.
                    If fatoraBased <> 0 Then
                        sarType = fatoraBased - 1
                    ElseIf documentType = 15 OrElse documentType = 16 Then
                        sarType = If(accountBased >= 0, accountBased, 3)
                    ElseIf user.UserSarType <> 0 Then
                        sarType = user.UserSarType - 1
                    ElseIf accountBased >= 0 Then
                        sarType = accountBased
                    End If
                    ' Types 1 and 3 allow 0 to 2, and all other types allow 0 to 3. Example: sheet
                    ' value 4 on a sales invoice becomes 3 and leaves the line unpriced.
                    If sarType < 0 OrElse
                       (sarType > If(documentType = 1 OrElse documentType = 3,
                                     2, 3)) Then Return line
Compute:
                    ' Invoked with a Nothing target because the members are static. The markup
                    ' comes from the sheet and the rounding flag from the user, and both feed the
                    ' unit-price call.
                    Dim markup As Decimal =
                        CDec(MarkupMethod.Invoke(Nothing, New Object() {sheet}))
                    Dim tq As Boolean =
                        CBool(RoundingMethod.Invoke(Nothing, New Object() {cn, tr, user}))
                    Dim res = UnitPriceMethod.Invoke(Nothing,
                        New Object() {cn, tr, documentType, sarType, ir, itemId,
                        unitId, Convert.ToDecimal(ir("UnitKmia"),
                            CultureInfo.InvariantCulture), currencyId,
                        currencyPrice, markup, tq})
                    ' A Nothing result from the engine leaves Price unset.
                    If res IsNot Nothing Then line.Price = CDec(res)

                    ' Discards anything the engine calls wrote within the transaction.
                    tr.Rollback()
                End Using
            Catch
                ' فشل التسعير لا يعرقل إنشاء المسودة.
            End Try
        End Using

        ' Reached both after pricing and after a swallowed exception, so names and the service
        ' flag are still returned either way.
        Return line
    End Function

End Class
