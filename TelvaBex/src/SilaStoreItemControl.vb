''' <summary>
''' تفاصيل الصنف داخل تبويب «متجر إلكتروني».
''' </summary>
Partial Public Class SilaStoreItemControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Store data access: opens connections, answers permission checks and performs the product
    ''' save inside the caller's transaction.
    ''' </summary>
    Private ReadOnly repo As VelratoStoreRepository
    ''' <summary>
    ''' Id of the item currently shown; a value of 0 or less disables the images button and switches
    ''' the status text to the "save the item first" message.
    ''' </summary>
    Private item As Long
    ''' <summary>
    ''' Row version bytes read from the Product row and handed to SaveProductWithin; stays Nothing
    ''' when the item has no Product row yet.
    ''' </summary>
    Private version As Byte()
    ''' <summary>
    ''' True while LoadItem fills the editors, so their change events do not mark the control as
    ''' dirty.
    ''' </summary>
    Private loading As Boolean

    ''' <summary>المتجر مهيأ ومفعّل: لا حفظ بدونه.</summary>
    Private storeEnabled As Boolean

    ''' <summary>
    ''' Set by Changed on user edits and cleared by LoadItem; while it is False, SaveHook returns
    ''' Nothing and Refresh reloads without asking.
    ''' </summary>
    Public Property Dirty As Boolean
    ''' <summary>تغيرت صور الصنف.</summary>
    Public Event ImagesChanged As EventHandler

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal repository As VelratoStoreRepository)
        Me.New()
        VelratoStoreAvailability.RequireAvailable()
        repo = repository
        ' Event handlers are wired only in this constructor, so an instance made with the
        ' parameterless constructor never tracks edits or reacts to its buttons.
        AddHandler imagesButton.Click, AddressOf OnImagesClick
        AddHandler refreshButton.Click, AddressOf OnRefreshClick
        AddHandler published.CheckedChanged, AddressOf Changed
        AddHandler guest.SelectedIndexChanged, AddressOf Changed
        AddHandler member.SelectedIndexChanged, AddressOf Changed
        AddHandler threshold.EditValueChanged, AddressOf Changed
    End Sub

    Private Sub OnImagesClick()
        SilaStoreDesktop.TryAction(Sub()
                                       SilaStoreDesktop.Images(Me.FindForm(), repo, item)
                                       ' Raised only after the Images call returns, letting the
                                       ' host refresh whatever shows the item's pictures.
                                       RaiseEvent ImagesChanged(Me, EventArgs.Empty)
                                   End Sub)
    End Sub

    ''' <summary>إلغاء التعديلات غير المحفوظة وإعادة تحميل الصنف المحفوظ.</summary>
    Private Sub OnRefreshClick()
        SilaStoreDesktop.TryAction(Sub()
                                       ' Unsaved edits are discarded only after the user answers
                                       ' Yes; a clean control reloads at once.
                                       If Not Dirty OrElse DevExpress.XtraEditors.XtraMessageBox.Show(
                                           "إلغاء تعديلات المتجر غير المحفوظة وإعادة التحميل؟", "إعادة تحميل",
                                           System.Windows.Forms.MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                                           LoadItem(item)
                                       End If
                                   End Sub)
    End Sub

    Private Sub Changed(ByVal sender As Object, ByVal e As EventArgs)
        If Not loading Then Dirty = True
    End Sub

    Public Sub LoadItem(ByVal id As Long)
        ' The Finally block resets this flag even on an early Return or an exception, so later
        ' edits are tracked again.
        loading = True
        Try
            item = id
            ' Reset before the query so that an item without a Product row saves with a Nothing
            ' version.
            version = Nothing
            Dirty = False
            Using c = repo.Open()
                ClearInfo()

                ' لم يُجهَّز المتجر بعد: حالة واحدة واضحة.
                If Not VelratoStoreRepository.Ready(c) Then
                    panel.Enabled = False
                    priceInfo.Text = "جهز التكامل من إعدادات المتجر أولًا"
                    storeEnabled = False
                    Return
                End If

                ' المتجر مهيأ. التفعيل يحكم (تهيئة المتجر وتعطيله).
                storeEnabled = CBool(VelratoStoreRepository.Scalar(c, Nothing,
                    "SELECT ISNULL((SELECT TOP(1) CONVERT(bit,Enabled) FROM sila_store.Settings WHERE Id=1),0)"))
                ' When the store is disabled, the editors show defaults and storeEnabled stays
                ' False, which makes SaveHook skip saving.
                If Not storeEnabled Then
                    published.Checked = False
                    guest.SelectedIndex = 0
                    member.SelectedIndex = 0
                    threshold.Value = 0D
                    panel.Enabled = False
                    stockInfo.Text = ""
                    priceInfo.Text = "المتجر الإلكتروني غير مفعّل؛ فعّله من الإعدادات ← المتجر الإلكتروني ← تهيئة المتجر."
                    Return
                End If

                panel.Enabled = True
                ' Each editor pair follows one permission: publishing and threshold share one,
                ' guest and member prices share another.
                published.Enabled = repo.Can("ChStorePublish")
                threshold.Enabled = published.Enabled
                guest.Enabled = repo.Can("ChStorePrices")
                member.Enabled = guest.Enabled
                imagesButton.Enabled = item > 0 AndAlso repo.Can("ChStoreImages")

                Dim t = VelratoStoreRepository.Table(c, Nothing, "SELECT * FROM sila_store.Product WHERE ItemID=@id",
                                                  "@id", item)
                ' Defaults are set first, so an item with no Product row appears unpublished, with
                ' no prices and a zero threshold.
                published.Checked = False
                guest.SelectedIndex = 0
                member.SelectedIndex = 0
                threshold.Value = 0D
                If t.Rows.Count > 0 Then
                    Dim r = t.Rows(0)
                    published.Checked = CBool(r("Published"))
                    ' Index 0 means no price (NULL); index n stores price level n-1, so GuestPrice
                    ' 2 selects index 3. SaveHook reverses this mapping.
                    guest.SelectedIndex = If(IsDBNull(r("GuestPrice")), 0, CInt(r("GuestPrice")) + 1)
                    member.SelectedIndex = If(IsDBNull(r("MemberPrice")), 0, CInt(r("MemberPrice")) + 1)
                    threshold.Value = CDec(r("Threshold"))
                    version = DirectCast(r("Version"), Byte())
                End If

                ' Returns a row only when the item appears in both the products and inventory
                ' views; otherwise the else branch shows a hint instead.
                Dim v = VelratoStoreRepository.Table(c, Nothing,
                                                  "SELECT p.CurrencyName,p.UnitID,p.UnitName,p.GuestPrice,p.MemberPrice,v.Balance,v.AvailableQuantity,v.InStock " _
                                                  & "FROM sila_store.v1_products p JOIN sila_store.v1_inventory v ON v.ItemID=p.ItemID WHERE p.ItemID=@id",
                                                  "@id", item)
                Dim syncText = If(item > 0, "احفظ التعديلات من زر حفظ الصنف.", "احفظ الصنف أولًا لإضافة الصور.")
                If v.Rows.Count > 0 Then
                    Dim r = v.Rows(0)
                    stockInfo.Text = "المتاح " & DisplayNumber(r("AvailableQuantity"), "0") & " " & Convert.ToString(r("UnitName")) &
                                     " من رصيد " & DisplayNumber(r("Balance"), "غير معروف") & " | " &
                                     If(CBool(r("InStock")), "متوفر", "غير متوفر")
                    Dim syncState = syncText
                    ' Takes the newest outbox entry for this product by highest Revision; the id
                    ' is compared as text.
                    Dim op = VelratoStoreRepository.Table(c, Nothing,
                        "SELECT TOP(1) State,DeliveredAt FROM sila_store.Outbox WHERE EntityKind='product' AND EntityID=@id ORDER BY Revision DESC",
                        "@id", item.ToString())
                    If op.Rows.Count > 0 Then
                        ' "delivered" counts as arrived, "failed" or "paused" needs review, and
                        ' any other state counts as pending.
                        syncState = If(CStr(op.Rows(0)("State")) = "delivered", "وصل الإشعار إلى المتجر",
                            If({"failed", "paused"}.Contains(CStr(op.Rows(0)("State"))),
                               "تحتاج مراجعة حالة الربط", "بانتظار الإرسال"))
                    End If
                    ' Prices are shown only to users allowed to edit them; everyone else sees only
                    ' the sync state.
                    priceInfo.Text = (If(guest.Enabled, "الضيف " & DisplayNumber(r("GuestPrice"), "بلا سعر") & " | المسجل " & DisplayNumber(r("MemberPrice"), "بلا سعر") & " " & Convert.ToString(r("CurrencyName")) & " | ", "") & syncState)
                Else
                    stockInfo.Text = If(item > 0, "تظهر بيانات المتجر بعد نشر الصنف وحفظه.", "")
                    priceInfo.Text = syncText

                End If
            End Using
        Finally
            loading = False
        End Try
    End Sub

    ''' <summary>مسح ملخص الرصيد والأسعار.</summary>
    Private Sub ClearInfo()
        stockInfo.Text = ""
        priceInfo.Text = ""
    End Sub

    ''' <summary>عرض الرقم بصيغة ثابتة، و empty عند غياب القيمة.</summary>
    Private Shared Function DisplayNumber(ByVal value As Object, ByVal empty As String) As String
        If IsDBNull(value) Then Return empty
        ' The format keeps up to three decimals without trailing zeros: 12.5 gives "12.5", 3.14159
        ' gives "3.142", and 7 gives "7".
        Return Convert.ToDecimal(value).ToString("0.###")
    End Function

    ''' <summary>
    ''' إجراء حفظ بيانات المتجر ضمن معاملة حفظ الصنف، أو Nothing إن لم يتغير شيء
    ''' أو كان المتجر غير مفعّل.
    ''' </summary>
    Public Function SaveHook() As Action(Of System.Data.SqlClient.SqlConnection, System.Data.SqlClient.SqlTransaction, Long)
        ' Returning Nothing tells the item save that there is no store work to add to its
        ' transaction.
        If Not Dirty OrElse Not storeEnabled Then Return Nothing

        ' A negative index (no selection) is treated as 0, so it saves as no price.
        Dim gi = If(guest.SelectedIndex < 0, 0, guest.SelectedIndex)
        Dim mi = If(member.SelectedIndex < 0, 0, member.SelectedIndex)
        Dim pub = published.Checked
        Dim gp As Integer? = If(gi = 0, CType(Nothing, Integer?), CType(gi - 1, Integer?))
        Dim mp As Integer? = If(mi = 0, CType(Nothing, Integer?), CType(mi - 1, Integer?))
        ' The threshold is clamped at zero and rounded to three places: -2 becomes 0, and 1.23456
        ' becomes 1.235.
        Dim th = Math.Round(If(threshold.Value < 0, 0D, threshold.Value), 3)
        ' All values are captured now, so the returned action saves the screen state as it was
        ' when SaveHook was called, even if the editors change afterwards.
        Dim ver = version

        ' The item id comes from the caller at save time rather than from the item field, so the
        ' action receives the id of the item being saved.
        Return Sub(c, tx, id) repo.SaveProductWithin(c, tx, id, pub, gp, mp, th, ver)
    End Function
End Class
