' Holds the fixed table of document kinds the AI features may create, and decides whether a given
' user may create or approve one. Each entry ties a lowercase kind key to a numeric document type,
' display name, web kind, licence scope and behaviour flags. Find resolves typed kind text to an
' entry. Denial then runs its checks in a fixed order: unsupported kind, licence, manufacturing
' activity, create permission, and finally approve permission. PermissionKey supplies the
' permission keys those checks use. CreateDenial and CreateDenialListed differ only in the access
' predicate they pass to Denial. DocumentModeOn separately reads the system setting for draft
' mode.
Imports System.Globalization

''' <summary>
''' سجل المستندات القابلة للتنفيذ عبر الذكاء الاصطناعي: يربط نوع المستند
''' بربوت الويب، وبصلاحية إنشائه في صلاحيات المستخدمين، وبسياسة الاعتماد
''' ونطاق الترخيص. المصدر الوحيد لقائمة المستندات في كل ما يتعلق بالذكاء
''' الاصطناعي (الدردشة، الأوامر المضافة، تعليم الأوامر، التفعيل).
''' </summary>
Friend NotInheritable Class VelratoAiDocumentRegistry

    ''' <summary>
    ''' Every Kind value is lowercase so that Find's lowered input can match it ordinally. Only the
    ''' five receipt and currency entries set PostedOnSave, which makes Denial also require approve
    ''' rights for them. The four entries with Supported = False carry a Reason, and Denial returns
    ''' that Reason before it reaches the licence check, so their empty LicenceScope is never
    ''' consulted.
    ''' </summary>
    Public Shared ReadOnly All As IList(Of VelratoAiDocKind) =
        New List(Of VelratoAiDocKind) From {
            New VelratoAiDocKind With {.Kind = "receipt", .DocumentType = 8,
                .Name = "إيصال قبض", .WebKind = "receipt.collection",
                .PostedOnSave = True, .LicenceScope = "Receipts"},
            New VelratoAiDocKind With {.Kind = "payment", .DocumentType = 9,
                .Name = "إيصال دفع", .WebKind = "receipt.payment",
                .PostedOnSave = True, .LicenceScope = "Receipts"},
            New VelratoAiDocKind With {.Kind = "cash_transfer", .DocumentType = 12,
                .Name = "تحويل خزينة", .WebKind = "receipt.transfer",
                .PostedOnSave = True, .LicenceScope = "Receipts"},
            New VelratoAiDocKind With {.Kind = "currency_buy", .DocumentType = 19,
                .Name = "شراء عملة", .WebKind = "currency.purchase",
                .PostedOnSave = True, .LicenceScope = "Currency"},
            New VelratoAiDocKind With {.Kind = "currency_sell", .DocumentType = 20,
                .Name = "بيع عملة", .WebKind = "currency.sale",
                .PostedOnSave = True, .LicenceScope = "Currency"},
            New VelratoAiDocKind With {.Kind = "journal", .DocumentType = 11,
                .Name = "قيد يومية", .WebKind = "journal.entry",
                .LicenceScope = "Accounting"},
            New VelratoAiDocKind With {.Kind = "financial_voucher", .DocumentType = 25,
                .Name = "سند مالي", .WebKind = "financialtxn.entry",
                .LicenceScope = "Accounting"},
            New VelratoAiDocKind With {.Kind = "sales_invoice", .DocumentType = 1,
                .Name = "فاتورة مبيعات", .WebKind = "sale.invoice",
                .LicenceScope = "Invoices", .HasItems = True},
            New VelratoAiDocKind With {.Kind = "purchase_invoice", .DocumentType = 2,
                .Name = "فاتورة مشتريات", .WebKind = "purchase.invoice",
                .LicenceScope = "Invoices", .HasItems = True},
            New VelratoAiDocKind With {.Kind = "sales_return", .DocumentType = 3,
                .Name = "مردود مبيعات", .WebKind = "sale.return",
                .LicenceScope = "Invoices", .HasItems = True},
            New VelratoAiDocKind With {.Kind = "purchase_return", .DocumentType = 4,
                .Name = "مردود مشتريات", .WebKind = "purchase.return",
                .LicenceScope = "Invoices", .HasItems = True,
                .AccountRequired = True},
            New VelratoAiDocKind With {.Kind = "quotation", .DocumentType = 5,
                .Name = "عرض سعر", .WebKind = "sale.quotation",
                .LicenceScope = "Invoices", .HasItems = True},
            New VelratoAiDocKind With {.Kind = "opening_stock", .DocumentType = 6,
                .Name = "بضاعة أول المدة", .WebKind = "stock.opening",
                .LicenceScope = "Inventory", .HasItems = True,
                .NoAccount = True},
            New VelratoAiDocKind With {.Kind = "stock_transfer", .DocumentType = 10,
                .Name = "مذكرة مخزون (تحويل بين مخزنين)",
                .WebKind = "stock.transfer", .LicenceScope = "Inventory",
                .HasItems = True, .NoAccount = True, .CostPriced = True},
            New VelratoAiDocKind With {.Kind = "purchase_quotation", .DocumentType = 13,
                .Name = "مشتريات مبدئية (طلب شراء)",
                .WebKind = "purchase.quotation", .LicenceScope = "Invoices",
                .HasItems = True},
            New VelratoAiDocKind With {.Kind = "manufacturing", .DocumentType = 14,
                .Name = "مذكرة تصنيع", .WebKind = "invoice.approve",
                .LicenceScope = "WorkOrders", .HasItems = True,
                .NoAccount = True},
            New VelratoAiDocKind With {.Kind = "material_issue", .DocumentType = 15,
                .Name = "إذن صرف", .WebKind = "stock.issue",
                .LicenceScope = "Inventory", .HasItems = True},
            New VelratoAiDocKind With {.Kind = "material_receipt", .DocumentType = 16,
                .Name = "إذن استلام", .WebKind = "stock.receipt",
                .LicenceScope = "Inventory", .HasItems = True},
            New VelratoAiDocKind With {.Kind = "supply_order", .DocumentType = 17,
                .Name = "أمر بيع", .WebKind = "sale.supplyorder",
                .LicenceScope = "Invoices", .HasItems = True},
            New VelratoAiDocKind With {.Kind = "purchase_order", .DocumentType = 18,
                .Name = "أمر شراء", .WebKind = "purchase.order",
                .LicenceScope = "Invoices", .HasItems = True},
            New VelratoAiDocKind With {.Kind = "count_memo", .DocumentType = 24,
                .Name = "مذكرة جرد", .WebKind = "stock.count.open",
                .LicenceScope = "Inventory", .HasItems = True,
                .NoAccount = True},
            New VelratoAiDocKind With {.Kind = "old_count", .DocumentType = 7,
                .Name = "جرد", .Supported = False,
                .Reason = "يُعمل من شاشة الجرد فقط."},
            New VelratoAiDocKind With {.Kind = "cement_booking", .DocumentType = 21,
                .Name = "إيصال حجز إسمنت", .Supported = False,
                .Reason = "يُعمل من شاشته فقط (بيانات السائق والمركبة)."},
            New VelratoAiDocKind With {.Kind = "hospital_invoice", .DocumentType = 22,
                .Name = "فاتورة خدمات المستشفى", .Supported = False,
                .Reason = "تُعمل من شاشات المستشفى فقط."},
            New VelratoAiDocKind With {.Kind = "hospital_operation", .DocumentType = 23,
                .Name = "العمليات الجراحية", .Supported = False,
                .Reason = "تُعمل من شاشات المستشفى فقط."}
        }

    ''' <summary>
    ''' All members are Shared, and this private constructor blocks creating instances.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function Find(ByVal kind As String) As VelratoAiDocKind
        ' A null kind becomes an empty string, and the input is trimmed and lowercased, so "
        ' Receipt " finds "receipt". Empty or unknown text yields Nothing, which Denial reports as
        ' an unknown document type.
        Dim k = If(kind, "").Trim().ToLowerInvariant()
        Return All.FirstOrDefault(
            Function(x) String.Equals(x.Kind, k, StringComparison.Ordinal))
    End Function

    Public Shared ReadOnly Property SupportedKinds As String()
        Get
            ' Rebuilt on every read, in the order of All, and leaves out the four entries flagged
            ' unsupported.
            Return All.Where(
                  Function(k) k.Supported).
                Select(Function(k) k.Kind).ToArray()
        End Get
    End Property

    ''' <summary>مفتاح صلاحية مستند الذكاء الاصطناعي المقابل لفعل.</summary>
    Public Shared Function PermissionKey(
            ByVal kind As VelratoAiDocKind,
            ByVal action As String) As String
        ' An empty key means no permission applies, and both Denial and CanApprove treat it as a
        ' refusal.
        If kind Is Nothing Then Return ""
        ' Example: the journal kind with action "Create" builds "accounting.journal.create" and
        ' returns it only if the catalog knows that key, otherwise "". Type 25 returns its key
        ' without that catalog check. Types 11, 24 and 25 lowercase the action directly, so those
        ' branches need a non-null action.
        Select Case kind.DocumentType
            Case 8, 9, 12, 19, 20
                Return SilaPermissionCatalog.ReceiptPermissionKey(kind.DocumentType, action)
            Case 11
                Dim k = "accounting.journal." & action.ToLowerInvariant()
                Return If(SilaPermissionCatalog.Find(k) Is Nothing, "", k)
            Case 25
                Return "accounting.financialtxn." & action.ToLowerInvariant()
            Case 24
                Dim k = "inventory.countmemo." & action.ToLowerInvariant()
                Return If(SilaPermissionCatalog.Find(k) Is Nothing, "", k)
            Case Else
                Return SilaPermissionCatalog.DocumentPermissionKey(
                    kind.DocumentType, action)
        End Select
    End Function

    ''' <summary>ترخيص الشركة يشمل نطاق المستند. نطاق فارغ لا يُتاح.</summary>
    Public Shared Function LicenceAvailable(ByVal kind As VelratoAiDocKind) As Boolean
        ' A missing scope, or an exception from the scope service, counts as not licensed, so
        ' lookup failures deny rather than allow.
        If kind Is Nothing OrElse kind.LicenceScope = "" Then Return False
        Try
            Return VelratoModuleAccessService.ScopeAvailable(kind.LicenceScope)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' سبب منع إنشاء المستند عبر الذكاء الاصطناعي (فارغ إن كان مسموحًا).
    ''' </summary>
    Public Shared Function CreateDenial(
            ByVal session As SilaTelegramAuthSession,
            ByVal kind As VelratoAiDocKind) As String
        ' An empty result means creation is allowed, and any other result is the message to show
        ' the user.
        Return Denial(session, kind, AddressOf SilaAiAccess.Can)
    End Function

    ''' <summary>بوابة القوائم: ممنوع = لا يظهر في قائمة التنفيذ.</summary>
    Friend Shared Function CreateDenialListed(
            ByVal session As SilaTelegramAuthSession,
            ByVal kind As VelratoAiDocKind) As String
        ' The same checks as CreateDenial, but using the listing predicate that decides whether
        ' the kind appears in the list of executable documents.
        Return Denial(session, kind, AddressOf SilaAiAccess.CanListed)
    End Function

    Private Shared Function Denial(
            ByVal session As SilaTelegramAuthSession,
            ByVal kind As VelratoAiDocKind,
            ByVal can As Func(Of SilaTelegramAuthSession, String, Boolean)) As String
        ' Only the first failing check is reported. Example: a sales invoice outside the licence
        ' gets the licence message even when the user also lacks create rights.
        If kind Is Nothing Then Return "نوع المستند غير معروف."
        If Not kind.Supported Then Return kind.Reason
        If Not LicenceAvailable(kind) Then
            Return "ترخيص الشركة لا يشمل «" & kind.Name & "»."
        End If
        ' المذكرة نشاط صناعي أو تجاري صناعي فقط (إعدادات النظام).
        If kind.DocumentType = 14 AndAlso Not ManufacturingActivity() Then
            ' Reached only for document type 14, the manufacturing memo. This also happens when
            ' ManufacturingActivity failed and returned False.
            Return "«" & kind.Name & "» للنشاط الصناعي أو التجاري الصناعي فقط " &
                "(إعدادات النظام)."
        End If
        ' An empty key (for example, a journal key absent from the catalog) is refused exactly
        ' like a missing right.
        Dim key = PermissionKey(kind, "create")
        If key = "" OrElse Not can(session, key) Then
            Return "لا تملك صلاحية «إنشاء» في «" & kind.Name &
                "». اطلبها من مدير النظام في «صلاحيات المستخدمين»."
        End If
        ' For posted-on-save kinds, saving also approves the document, so the approve right is
        ' checked with the same predicate as create.
        If kind.PostedOnSave Then
            Dim approve = PermissionKey(kind, "approve")
            If approve = "" OrElse Not can(session, approve) Then
                Return "«" & kind.Name & "» يُعتمد عند حفظه، ولا تملك صلاحية «اعتماد» فيه."
            End If
        End If
        ' All checks passed.
        Return ""
    End Function

    ''' <summary>
    ''' Any exception counts as no manufacturing activity, which keeps type 14 denied when the
    ''' setting cannot be read.
    ''' </summary>
    Private Shared Function ManufacturingActivity() As Boolean
        Try
            Return VelratoModuleAccessService.ManufacturingActivityAvailable()
        Catch
            Return False
        End Try
    End Function

    ''' <summary>الاعتماد فقط (بدون إنشاء).</summary>
    Public Shared Function CanApprove(
            ByVal session As SilaTelegramAuthSession,
            ByVal kind As VelratoAiDocKind) As Boolean
        ' Approval first requires every create check to pass. For posted-on-save kinds that
        ' includes approve already, and the approve check below then repeats it with
        ' SilaAiAccess.Can.
        If CreateDenial(session, kind) <> "" Then Return False
        Dim key = PermissionKey(kind, "approve")
        Return key <> "" AndAlso SilaAiAccess.Can(session, key)
    End Function

    ''' <summary>
    ''' وضع الذكاء للمستندات السريع (مسودة + إعادة تحميل) أم التقليدي
    ''' (ترحيل مباشر) — الإعداد في إعدادات النظام. إن لم يوجد العمود بعد
    ''' أو فشل الاستعلام يُعامل كوضع سريع.
    ''' </summary>
    Public Shared Function DocumentModeOn() As Boolean
        ' If the column does not exist, the batch returns 1. Otherwise the SELECT runs through
        ' sp_executesql, so the statement naming the column is compiled only when the column
        ' exists. It reads the first group-0 settings row by IDNumber and maps NULL to 1.
        Try
            Dim dt = SilaSqlExecutor.ExecuteLookup(
                "IF COL_LENGTH(N'dbo.TblProgSetting',N'VelratoAiDocumentMode') " &
                "IS NULL SELECT 1 AS M ELSE EXEC sys.sp_executesql " &
                "N'SELECT TOP(1) ISNULL(VelratoAiDocumentMode,1) AS M FROM " &
                "dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 " &
                "ORDER BY IDNumber'", New SqlClient.SqlParameter() {}, Nothing)
            ' No row or any nonzero value means quick draft mode. Only an explicit 0 selects the
            ' traditional direct-posting mode.
            Return dt.Rows.Count = 0 OrElse
                   Convert.ToInt32(dt.Rows(0)("M"),
                                   CultureInfo.InvariantCulture) <> 0
        Catch
            ' Any query or conversion failure falls back to quick mode.
            Return True
        End Try
    End Function
End Class
