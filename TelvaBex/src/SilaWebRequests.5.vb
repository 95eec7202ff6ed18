' Turns the machine kind strings of web requests into the Arabic labels shown to users, with a
' single shared lookup. Some labels are literal text; others come from the document-type name
' table or from constants declared on this class.
Partial Public NotInheritable Class SilaWebRequests
#Region "API"

    ''' <summary>
    ''' Walks the Select Case from the top and returns the label of the first Case that matches. For
    ''' example, "sale.return" gives its literal label, and "stock.issue" gives whatever
    ''' SilaDocumentTypeNames returns for StockIssue. A kind that matches no Case is returned
    ''' unchanged, and Nothing gives "".
    ''' </summary>
    Friend Shared Function KindLabel(ByVal kind As String) As String
        ' Nothing is turned into an empty string before matching, so a null kind reaches Case Else
        ' and the method never returns Nothing.
        Select Case If(kind, "")
            Case "sale.invoice" : Return "فاتورة بيع"
            Case "sale.return" : Return "مردود بيع"
            Case "purchase.invoice" : Return "فاتورة شراء"
            Case "purchase.return" : Return "مردود شراء"
            Case "sale.quotation" : Return "عرض سعر"
            ' These labels are not literals here, so they follow the document-type name table.
            ' Changing a name there changes the request label too.
            Case "sale.supplyorder" : Return SilaDocumentTypeNames.Name(SilaDocumentTypes.SupplyOrder)
            Case "purchase.quotation" : Return "طلب شراء"
            Case "purchase.order" : Return "أمر شراء"
            Case "stock.transfer" : Return "مذكرة مخزون"
            Case "stock.issue" : Return SilaDocumentTypeNames.Name(SilaDocumentTypes.StockIssue)
            Case "stock.receipt" : Return SilaDocumentTypeNames.Name(SilaDocumentTypes.StockReceipt)
            Case "stock.opening" : Return "رصيد افتتاحي"
            ' Named constants are matched by their values. If a constant ever equals a literal
            ' listed above it, only the earlier Case will run, because Select Case stops at the
            ' first match.
            Case ManufacturingCreateKind : Return SilaDocumentTypeNames.Name(SilaDocumentTypes.Manufacturing)
            Case "stock.count.open" : Return "فتح مذكرة جرد"
            Case "stock.count.lines" : Return "سطور جرد"
            Case "stock.count.submit" : Return "إرسال مذكرة جرد"
            Case "receipt.collection" : Return "إيصال قبض"
            Case "receipt.payment" : Return "إيصال دفع"
            Case "receipt.transfer" : Return "تحويل خزينة"
            ' The constant Cases below work the same way as the string literals. Kinds that are
            ' renamed through their constants keep their labels without any edit here.
            Case ReservationKind : Return "إيصال حجز"
            Case MarbleWageKind : Return "يومية فني رخام"
            Case "journal.entry" : Return "قيد مالي"
            Case BranchDocEditKind : Return "تعديل مستند من الفرع"
            ' The label comes from a class constant, so it stays the same as wherever else that
            ' constant is shown.
            Case "workorder.delete" : Return DesktopWorkOrderDeleteLabel
            Case BranchDocDeleteKind : Return "حذف مستند من الفرع"
            Case "currency.purchase" : Return "شراء عملة"
            Case "currency.sale" : Return "بيع عملة"
            Case "account.create" : Return "بطاقة حساب جديدة"
            Case CardAccountKind : Return "تعديل بطاقة حساب"
            Case "item.create" : Return "بطاقة صنف جديدة"
            Case CardItemKind : Return "تعديل بطاقة صنف"
            Case DesktopWorkOrderCreateKind : Return "أمر عمل جديد"
            Case DesktopWorkOrderUpdateKind : Return "تعديل أمر عمل"
            Case "category.create" : Return "تصنيف أصناف"
            Case "costcenter.create" : Return "مركز تكلفة جديد"
            Case "shift.open" : Return "فتح وردية"
            Case "shift.join" : Return "الدخول في وردية"
            ' This label is keyed on the BatchShiftService constant, so the kind sent for closing
            ' a shift must carry that same value.
            Case BatchShiftService : Return "إقفال وردية"
            Case "settlement.cash" : Return "تسوية خزينة"
            Case "settlement.card" : Return "تسوية بطاقة / مصرف"
            Case "invoice.update" : Return "تعديل فاتورة"
            Case "invoice.delete" : Return "حذف فاتورة"
            Case "invoice.approve" : Return "ترحيل فاتورة"
            Case "invoice.cancel" : Return "تعليق فاتورة"
            Case "receipt.approve" : Return "ترحيل إيصال"
            Case "receipt.cancel" : Return "تعليق إيصال"
            Case "journal.cancel" : Return "تعليق قيد"
            Case "receipt.update" : Return "تعديل إيصال"
            Case "receipt.delete" : Return "حذف إيصال"
            Case "journal.update" : Return "تعديل قيد"
            Case "journal.delete" : Return "حذف قيد"
            Case "journal.post" : Return "ترحيل قيد"
            Case "message.claim" : Return "رسالة مطالبة"
            Case "message.statement" : Return "رسالة كشف حساب"
            Case "message.invoice" : Return "إرسال فاتورة"
            Case "message.receipt" : Return "إرسال إيصال"
            Case "pos.preview" : Return "معاينة سداد"
            Case "invoice.context" : Return "بيانات الفاتورة"
            Case "financialtxn.entry" : Return "سند مالي"
            Case "payroll.run" : Return "كشف مرتبات"
            Case "asset.sale" : Return "بيع أصل"
            Case "asset.movement" : Return "حركة أصل"
            Case "financialtxn.update" : Return "تعديل سند مالي"
            Case "financialtxn.approve" : Return "اعتماد سند مالي"
            Case "financialtxn.cancel" : Return "إلغاء اعتماد سند مالي"
            Case "financialtxn.delete" : Return "حذف سند مالي"
            Case "financialtxn.lock" : Return "قفل سند مالي"
            ' The three document families share one label here. A caller that needs to tell them
            ' apart must use the kind itself, not this label.
            Case "invoice.lock", "receipt.lock", "journal.lock" : Return "قفل مستند"
            ' As with locking, unlocking an invoice, receipt or journal produces the same label.
            Case "invoice.unlock", "receipt.unlock", "journal.unlock" : Return "فتح قفل مستند"
            Case "document.classify" : Return "تغيير درجة السرية"
            Case "financialtxn.unlock" : Return "فتح قفل سند مالي"
            Case "account.transaction" : Return "معاملة حساب"
            Case "project.create" : Return "إضافة مشروع"
            Case "project.update" : Return "تعديل مشروع"
            Case "branch.create" : Return "إضافة فرع"
            Case "branch.update" : Return "تعديل فرع"
            Case "branch.users.set" : Return "الفروع المسموحة"
            Case "branch.setup.propose" : Return "اقتراح تهيئة الفرع"
            Case "branch.setup" : Return "تهيئة الفرع"
            Case "attachment.begin" : Return "رفع مرفقات"
            Case "attachment.commit" : Return "إضافة مستند للأرشيف"
            Case "attachment.delete" : Return "حذف من الأرشيف"
            ' The parse, profile and validate steps of an import all show one label. Only the
            ' commit step gets its own label below.
            Case "import.parse", "import.profile", "import.validate" : Return "قراءة ملف استيراد"
            Case "import.commit" : Return "الاستيراد الذكي"
            Case "order.confirm" : Return "تأكيد الأمر"
            Case "order.close" : Return "إغلاق الأمر"
            Case "order.reopen" : Return "إعادة فتح الأمر"
            Case "order.create.target" : Return "إنشاء من أمر"
            Case "order.price" : Return "تسعير أمر البيع"
            Case "order.produce" : Return "تسجيل إنتاج"
            Case "crm.activity.create" : Return "إنشاء متابعة / تكليف"
            Case "crm.visit.checkin" : Return "تسجيل وصول زيارة"
            Case "crm.visit.checkout" : Return "تسجيل انصراف زيارة"
            ' Unknown kinds fall back to the raw kind string. A new kind still shows something
            ' readable before a label is added. An empty kind yields "".
            Case Else : Return If(kind, "")
        End Select
    End Function
#End Region
End Class
