' Shared helpers for the store-integration desktop screens. They build a repository tied to the
' current company connection and user, and buttons whose clicks pass through one error dialog.
' They also build combo editors filled with price levels or lookup rows, and grid display text
' that replaces stored codes with Arabic labels. SilaStoreCommand maps each SilaStoreAction to a
' caption and an SVG icon, and SilaStoreMenuItem and Button reuse it. SilaStoreVisuals loads the
' icons for every control here. The remaining shared members open the store forms with the owner
' and repository they are given.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors.Controls

Public NotInheritable Class SilaStoreDesktop
    ''' <summary>
    ''' Maps stored codes to Arabic labels. DisplayText uses it only for State, Status and
    ''' PolicyKind columns, and a code missing from it keeps the grid's own text.
    ''' </summary>
    Private Shared ReadOnly codeNames As New Dictionary(Of String, String)() From {{"account", "حساب عميل"}, {"group", "مجموعة عملاء"}, {"pending", "بانتظار المعالجة"}, {"processing", "تم الاستلام"}, {"pending_review", "تحت المراجعة"}, {"imported", "مبدئية"}, {"approved", "تم الاعتماد"}, {"confirmed", "مؤكد"}, {"delivered", "تم التسليم"}, {"cancelled", "ملغى"}, {"failed", "متعثر"}, {"paused", "متوقف"}}
    ''' <summary>
    ''' Checks availability first, then captures the connection string and user number at creation
    ''' time. The callback handed to the repository compares them with the current values and throws
    ''' if either changed, so a screen opened for one company or user cannot act under another.
    ''' </summary>
    Public Shared Function Repository() As VelratoStoreRepository
        VelratoStoreAvailability.RequireAvailable()
        Dim company = TelvaBexModule.OBJ.SQLconn.ConnectionString, user = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Return New VelratoStoreRepository(company, user, Sub()
                                                          If user <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse company <> TelvaBexModule.OBJ.SQLconn.ConnectionString Then Throw New InvalidOperationException("تغيرت الشركة أو المستخدم؛ أعد فتح الشاشة")
                                                      End Sub)
    End Function
    ''' <summary>
    ''' Runs an action and turns any exception into a warning dialog instead of letting it escape.
    ''' SQL errors show their SQL error number in the detail text, and other errors show their
    ''' message. Nothing is rethrown, so the caller cannot tell whether the action succeeded.
    ''' </summary>
    Public Shared Sub TryAction(ByVal action As Action)
        Try
            action.Invoke()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "SilaStoreDesktop.TryAction", Nothing, If(TypeOf ex Is SqlException, "تعذر تنفيذ العملية في قاعدة البيانات. رمز SQL: " + CType(ex, SqlException).Number.ToString(), ex.Message), Windows.Forms.MessageBoxIcon.Warning, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds a compact, icon-only button. Its click goes through TryAction, so a failing handler
    ''' shows the dialog rather than leaving the form.
    ''' </summary>
    Public Shared Function Button(ByVal command As SilaStoreAction, ByVal action As Action) As DevExpress.XtraEditors.SimpleButton
        Dim b As New SilaStoreCommand(command, True)
        AddHandler b.Click, Sub() SilaStoreDesktop.TryAction(action)
        Return b
    End Function
    ''' <summary>
    ''' With inherit set, the list gains a store-default item with value -1 at the top.
    ''' </summary>
    Public Shared Function Prices(ByVal inherit As Boolean) As SilaStoreChoice
        Return New SilaStorePriceChoice(inherit)
    End Function
    ''' <summary>
    ''' The query must return Name and ID columns. ID becomes the item value as a Long, and every
    ''' item uses image index 5, which is "document" in SilaStoreChoice's icon list. For example,
    ''' rows (7, A) and (9, B) give values 7 and 9, with 7 selected. An empty result selects
    ''' nothing, so Selected then returns 0.
    ''' </summary>
    Public Shared Function Lookup(ByVal repo As VelratoStoreRepository, ByVal sql As String) As SilaStoreChoice
        Dim c As New SilaStoreChoice()
        For Each row As Data.DataRow In repo.Read(sql).Rows
            c.Properties.Items.Add(New ImageComboBoxItem(CStr(row("Name")), CLng(row("ID")), 5))
        Next
        If c.Properties.Items.Count > 0 Then c.SelectedIndex = 0
        Return c
    End Function
    ''' <summary>
    ''' Returns the chosen item's value as a Long, or 0 when nothing is chosen or the value is
    ''' DBNull. On a price choice, the store-default item comes back as -1.
    ''' </summary>
    Public Shared Function Selected(ByVal c As SilaStoreChoice) As Long
        If c.EditValue IsNot Nothing AndAlso Not IsDBNull(c.EditValue) Then Return Convert.ToInt64(c.EditValue)
        Return 0
    End Function
    ''' <summary>
    ''' Returns a label for a grid cell, or Nothing to keep the default text. The value is formatted
    ''' with the invariant culture so that numeric codes compare the same under any locale. For the
    ''' price fields, a null or empty value reads as the store default. For example, a MemberPrice
    ''' of 2 gets the second-price label, while 4 gets Nothing.
    ''' </summary>
    Public Shared Function DisplayText(ByVal fieldName As String, ByVal value As Object) As String
        Dim s = If(value Is Nothing OrElse IsDBNull(value), "", Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
        If {"GuestPrice", "MemberPrice", "PriceMode"}.Contains(fieldName) Then
            Select Case s
                Case "" : Return "افتراضي المتجر"
                Case "0" : Return "بلا سعر"
                Case "1" : Return "السعر الأول"
                Case "2" : Return "السعر الثاني"
                Case "3" : Return "السعر الثالث"
                Case Else : Return Nothing
            End Select
        End If
        ' Status-like fields translate only known codes. For example, "approved" gets its label,
        ' and an unknown code returns Nothing.
        If {"State", "Status", "PolicyKind"}.Contains(fieldName) AndAlso codeNames.ContainsKey(s) Then Return codeNames(s)
        Return Nothing
    End Function
    ''' <summary>
    ''' Sends every column's display text through DisplayText. Call it once per view, since each
    ''' call adds another handler.
    ''' </summary>
    Public Shared Sub Translate(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
        AddHandler view.CustomColumnDisplayText, Sub(s, e)
                                                     ' Skips calls that carry no column or no data-source
                                                     ' row (a negative index), leaving their text
                                                     ' unchanged.
                                                     If e.ListSourceRowIndex >= 0 AndAlso e.Column IsNot Nothing Then
                                                         Dim t = SilaStoreDesktop.DisplayText(e.Column.FieldName, e.Value)
                                                         If t IsNot Nothing Then e.DisplayText = t
                                                     End If
                                                 End Sub
    End Sub
    ''' <summary>
    ''' Requires a financial shift before approving. A negative shift means none was chosen, and the
    ''' exception stops the call before SilaStoreOrders.Approve runs. Otherwise the shift number is
    ''' passed on with the order id and the price flag.
    ''' </summary>
    Public Shared Function ApproveFromDesktop(ByVal owner As Windows.Forms.Form, ByVal repo As VelratoStoreRepository, ByVal id As Guid, ByVal acceptPrice As Boolean) As VelratoInvoiceEntrySaveResult
        Dim shift = SilaShiftService.EnsureFinancialShift(owner) : If shift < 0 Then Throw New InvalidOperationException("لم يتم تحديد وردية للاعتماد")
        Return SilaStoreOrders.Approve(repo, id, acceptPrice, shift)
    End Function
    Public Shared Sub QuickStart(ByVal owner As Windows.Forms.Form)
        FrmStoreGuide.Run(owner)
    End Sub
    Public Shared Sub Images(ByVal owner As Windows.Forms.Form, ByVal repo As VelratoStoreRepository, ByVal item As Long)
        FrmStoreImages.Run(owner, repo, item)
    End Sub
    Public Shared Sub Orders(ByVal owner As Windows.Forms.Form, ByVal repo As VelratoStoreRepository)
        FrmStoreOrders.Run(owner, repo)
    End Sub
    Public Shared Sub AccountPrice(ByVal owner As Windows.Forms.Form, ByVal repo As VelratoStoreRepository, ByVal accountID As Long)
        FrmStoreAccountPrice.Run(owner, repo, accountID)
    End Sub
    ''' <summary>
    ''' An accountID of 0 is the default and is passed to the form unchanged.
    ''' </summary>
    Public Shared Sub Policies(ByVal owner As Windows.Forms.Form, ByVal repo As VelratoStoreRepository, Optional ByVal accountID As Long = 0)
        FrmStorePolicies.Run(owner, repo, accountID)
    End Sub
    Public Shared Sub Bulk(ByVal owner As Windows.Forms.Form, ByVal repo As VelratoStoreRepository)
        FrmStoreBulk.Run(owner, repo)
    End Sub
End Class
Public Class SilaStoreVisuals
    ''' <summary>
    ''' Creates a resource manager on each call and looks up the key. A resource stored as SVG
    ''' markup text is parsed from its UTF-8 bytes, and anything else is cast straight to SvgImage.
    ''' A key that is missing yields Nothing, and a key holding another type throws
    ''' InvalidCastException.
    ''' </summary>
    Public Shared Function Icon(ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        Dim v = New System.ComponentModel.ComponentResourceManager(GetType(SilaStoreVisuals)).GetObject(key)
        Dim s = TryCast(v, String)
        Return If(s IsNot Nothing, DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(s))), DirectCast(v, DevExpress.Utils.Svg.SvgImage))
    End Function
End Class
Public Class SilaStoreTab
    Inherits DevExpress.XtraTab.XtraTabPage
    Public Sub New()
        ImageOptions.SvgImage = SilaStoreVisuals.Icon("store")
        ImageOptions.SvgImageSize = New Size(18, 18)
    End Sub
End Class
Public Class SilaStoreCommand
    Inherits DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' The action this button stands for, fixed at construction so handlers can tell buttons apart.
    ''' </summary>
    Public ReadOnly ActionID As SilaStoreAction
    ''' <summary>
    ''' Every SilaStoreAction used must have a case below, because an unlisted value throws
    ''' ArgumentOutOfRangeException, and SilaStoreMenuItem fails the same way. Each icon key must
    ''' also exist as a resource of SilaStoreVisuals.
    ''' </summary>
    Public Sub New(ByVal action As SilaStoreAction, Optional ByVal compact As Boolean = False)
        ActionID = action
        Dim icon = "store", caption = ""
        Select Case action
            Case SilaStoreAction.Images : caption = "صور الصنف" : icon = "images"
            Case SilaStoreAction.AddImage : caption = "إضافة صور" : icon = "addImage"
            Case SilaStoreAction.Refresh : caption = "تحديث" : icon = "refresh"
            Case SilaStoreAction.Retry : caption = "إعادة محاولة المتعثر" : icon = "retry"
            Case SilaStoreAction.Sync : caption = "إعادة مزامنة الكتالوج" : icon = "sync"
            Case SilaStoreAction.Setup : caption = "تهيئة المتجر" : icon = "SettingsSvg"
            Case SilaStoreAction.Upgrade : caption = "تحديث مخطط التكامل" : icon = "upgrade"
            Case SilaStoreAction.Policies : caption = "أسعار المجموعات والحسابات" : icon = "price"
            Case SilaStoreAction.AccountPrice : caption = "سعر حساب المتجر" : icon = "price"
            Case SilaStoreAction.ReviewPrice : caption = "اعتماد السعر المراجع" : icon = "price"
            Case SilaStoreAction.Orders : caption = "طلبات المتجر" : icon = "orders"
            Case SilaStoreAction.Details : caption = "تفاصيل الطلب" : icon = "document"
            Case SilaStoreAction.Invoice : caption = "فتح الفاتورة" : icon = "invoice"
            Case SilaStoreAction.Help : caption = "دليل الاستخدام" : icon = "help"
            Case SilaStoreAction.ImageCaption : caption = "وصف الصورة" : icon = "document"
            Case SilaStoreAction.SavePolicy : caption = "حفظ السعر" : icon = "save"
            Case SilaStoreAction.ApplyBulk : caption = "تطبيق على المحدد" : icon = "approve"
            Case SilaStoreAction.Approve : caption = "اعتماد كمبيعات" : icon = "approve"
            Case SilaStoreAction.Deliver : caption = "تم التسليم" : icon = "delivery"
            Case SilaStoreAction.Publish : caption = "إظهار / إخفاء" : icon = "store"
            Case SilaStoreAction.SaveSettings : caption = "حفظ" : icon = "save"
            Case SilaStoreAction.DeleteImage : caption = "حذف الصورة" : icon = "delete"
            Case SilaStoreAction.CancelOrder : caption = "إلغاء المبدئية" : icon = "cancel"
            Case SilaStoreAction.Unlink : caption = "تعطيل الربط" : icon = "unlink"
            Case SilaStoreAction.Import : caption = "استيراد تهيئة النشر CSV" : icon = "import"
            Case SilaStoreAction.Health : caption = "حالة الربط" : icon = "InfoSvg"
            Case SilaStoreAction.Review : caption = "تحت المراجعة" : icon = "search"
            Case SilaStoreAction.Link : caption = "ربط المستخدم" : icon = "account"
            Case SilaStoreAction.MoveUp : caption = "تحريك للأعلى" : icon = "up"
            Case SilaStoreAction.MoveDown : caption = "تحريك للأسفل" : icon = "down"
            Case SilaStoreAction.Bulk : caption = "إدارة الأصناف" : icon = "inventory"
            Case SilaStoreAction.More : caption = "المزيد" : icon = "more"
            Case SilaStoreAction.SqlAccount : caption = "حساب SQL للمتجر" : icon = "DatabaseSvg"
            Case SilaStoreAction.Log : caption = "سجل الربط" : icon = "ListSvg"
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(action))
        End Select
        ' Compact buttons drop the text but keep the caption as AccessibleName and ToolTip. They
        ' are 51 pixels wide with a 24-pixel icon on the left, against 125 pixels and a 20-pixel
        ' icon on the right. The name is "Store" plus the enum name, for example "StoreRefresh".
        Name = "Store" & action.ToString() : Text = If(compact, "", caption) : AccessibleName = caption : ToolTip = caption : Size = New Size(If(compact, 51, 125), 41) : Dock = Windows.Forms.DockStyle.Right : Margin = New Windows.Forms.Padding(0) : PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light : ImageOptions.Location = If(compact, DevExpress.XtraEditors.ImageLocation.MiddleLeft, DevExpress.XtraEditors.ImageLocation.MiddleRight) : Font = New Font("Segoe UI", 9.5F) : ImageOptions.SvgImageSize = If(compact, New Size(24, 24), New Size(20, 20)) : ImageOptions.SvgImage = SilaStoreVisuals.Icon(icon)
    End Sub
End Class
Public Class SilaStoreMenuItem
    Inherits DevExpress.XtraBars.BarButtonItem
    Public Sub New(ByVal action As SilaStoreAction)
        ' Builds a temporary full-size command only to copy its name, caption (read from ToolTip)
        ' and icon, then disposes it. The SvgImage reference is kept on the menu item afterwards.
        Using c As New SilaStoreCommand(action, False) : Name = c.Name : Caption = c.ToolTip : ImageOptions.SvgImage = c.ImageOptions.SvgImage : ImageOptions.SvgImageSize = New Size(16, 16) : End Using
    End Sub
End Class
Public Class SilaStoreCommandBar
    Inherits DevExpress.XtraEditors.PanelControl
    Public Sub New()
        ' A 45-pixel strip docked at the bottom with right-to-left layout, meant to hold the
        ' right-docked command buttons.
        Dock = Windows.Forms.DockStyle.Bottom : Height = 45 : Padding = New Windows.Forms.Padding(2) : RightToLeft = Windows.Forms.RightToLeft.Yes : BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder : End Sub
End Class
Public Class SilaStoreChoice
    Inherits DevExpress.XtraEditors.ImageComboBoxEdit
    ''' <summary>
    ''' Icons owned by this editor and disposed with it. Their order sets the image indexes that
    ''' items refer to.
    ''' </summary>
    Private ReadOnly icons As New DevExpress.Utils.SvgImageCollection()
    Public Sub New()
        ' The image indexes are 0 SettingsSvg, 1 delete, 2 price, 3 account, 4 inventory, 5
        ' document and 6 store. Text editing is disabled, so only listed items can be chosen.
        For Each k In New String() {"SettingsSvg", "delete", "price", "account", "inventory", "document", "store"} : icons.Add(k, SilaStoreVisuals.Icon(k)) : Next : icons.ImageSize = New Size(16, 16) : Properties.SmallImages = icons : Properties.Buttons.Clear() : Properties.Buttons.Add(New EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)) : Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor : Properties.AutoHeight = False : Properties.Appearance.Options.UseTextOptions = True : Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center : Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center : Size = New Size(210, 30)
    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then icons.Dispose()
        MyBase.Dispose(disposing) : End Sub
End Class
Public Class SilaStorePriceChoice
    Inherits SilaStoreChoice
    Public Sub New(Optional ByVal inherit As Boolean = True)
        ' The store default has value -1, no price has 0, and the price levels have 1 to 3.
        ' Without inherit, index 1 is the first price level, so that becomes the initial choice
        ' instead of no price.
        If inherit Then Properties.Items.Add(New ImageComboBoxItem("افتراضي المتجر", -1, 0))
        Properties.Items.Add(New ImageComboBoxItem("بلا سعر", 0, 1)) : Properties.Items.Add(New ImageComboBoxItem("السعر الأول", 1, 2)) : Properties.Items.Add(New ImageComboBoxItem("السعر الثاني", 2, 2)) : Properties.Items.Add(New ImageComboBoxItem("السعر الثالث", 3, 2)) : SelectedIndex = If(inherit, 0, 1)
    End Sub
End Class
