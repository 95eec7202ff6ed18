''' <summary>Snapshot إعدادات دورة الأوامر (IDs.1) — تحمّل مرّة لكل مستند وتُمرَّر للخدمات.</summary>
Public NotInheritable Class SilaOrderWorkflowSettingsSnapshot
    ''' <summary>بنية مخطط الدورة جاهزة.</summary>
    Public Property SchemaReady As Boolean
    ''' <summary>الدورة مفعّلة على المستند.</summary>
    Public Property Enabled As Boolean
    ''' <summary>حد الاعتماد (0 = عطّل): ما زاد على صافي المستند المؤكَّد يحتاج اعتمادًا (IDs.2).</summary>
    Public Property ApprovalLimit As Decimal
    ''' <summary>سماحية الاستيفاء % (0-100) (IDs.1).</summary>
    Public Property VarianceTolerancePercent As Decimal
    ''' <summary>إذن ضمني لكل مستند دخل في دورة الأوامر.</summary>
    Public Property AutoPermit As Boolean = True
    ''' <summary>TblGlobalSetting.useWorkOrder.</summary>
    Public Property UseWorkOrder As Boolean
    ''' <summary>طريقة تقييم أسعار الإنتاج الافتراضية (TblGlobalSetting.ProductionValuation).</summary>
    Public Property ProductionValuation As Integer = 1
    ''' <summary>TblGlobalSetting.ProductionCreditTree.</summary>
    Public Property ProductionCreditTree As Long
    ''' <summary>دفتر الإنتاج (TblGlobalSetting.ProductionSheet).</summary>
    Public Property ProductionSheet As Long
    ''' <summary>نوع السيستم.</summary>
    Public Property SystemType As Long
    ''' <summary>جانبا الشراء/البيع في الدورة معروفان — حتى نفرّق «لم تُعطّل» عن «المعتمد فارغ».</summary>
    Public Property SidesKnown As Boolean
    ''' <summary>الشراء كجانب داخل الدورة.</summary>
    Public Property PurchaseSideInCycle As Boolean
    ''' <summary>البيع كجانب داخل الدورة.</summary>
    Public Property SalesSideInCycle As Boolean
    ''' <summary>الجانب مفعّل = الدورة مفعّلة [+ الجانب داخل الدورة]. إن لم يُعرف أيُّ جانب أو لم يُحدَّد أيٌّ منهما = الدورة الافتراضية.</summary>
    Public Function SideEnabled(purchase As Boolean) As Boolean
        ' A disabled workflow turns both sides off.
        If Not Me.Enabled Then Return False
        ' When the sides are unknown, or neither side is marked, the whole cycle applies to both
        ' sides. For example, with Enabled True and both side flags False, the result is True for
        ' purchase and for sales.
        If Not Me.SidesKnown OrElse (Not Me.PurchaseSideInCycle AndAlso Not Me.SalesSideInCycle) Then Return True
        Return If(purchase, Me.PurchaseSideInCycle, Me.SalesSideInCycle)
    End Function
    ''' <summary>وضع الإيقاف (آمن؛ لا يغيّر سلوك أي موديول).</summary>
    Public Shared Function Off() As SilaOrderWorkflowSettingsSnapshot
        ' A default instance has Enabled False, so SideEnabled always returns False. AutoPermit
        ' still defaults to True and ProductionValuation to 1.
        Return New SilaOrderWorkflowSettingsSnapshot()
    End Function
End Class
