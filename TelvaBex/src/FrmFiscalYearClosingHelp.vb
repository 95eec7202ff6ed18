''' <summary>
''' Read-only help window for the year-closing wizard. On load it fills five tab pages' memo boxes
''' with Arabic step-by-step guidance, then opens the tab named by InitialSection. InitialSection is
''' read only once, during Load, so a caller must set it before the form is shown. Helper methods
''' can build a tab page around a memo and load the page's SVG icon from string resources.
''' </summary>
Public Class FrmFiscalYearClosingHelp

    ''' <summary>
    ''' Section key that picks the tab to open. It is trimmed and upper-cased before matching, so it
    ''' must not be Nothing. The default "OPERATION" matches no case label and therefore opens the
    ''' workflow tab.
    ''' </summary>
    Public Property InitialSection As String = "OPERATION"

    ''' <summary>
    ''' Reads the resource entry as a string, encodes it as UTF-8 bytes and parses those bytes as
    ''' SVG markup. The icon must therefore be stored as SVG text rather than as a binary resource.
    ''' </summary>
    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' Puts a memo onto a tab page and styles it as a read-only, word-wrapped reader. The caption
    ''' is used as the visible tab text and as the suffix of both control names, so caption
    ''' "Opening" yields "PageOpening" and "MemoOpening". Two pages given the same caption get
    ''' identical names.
    ''' </summary>
    Private Sub ConfigureHelpPage(ByVal page As DevExpress.XtraTab.XtraTabPage, ByVal memo As DevExpress.XtraEditors.MemoEdit, ByVal caption As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        page.Controls.Add(memo)
        page.Name = "Page" & caption
        page.Padding = New System.Windows.Forms.Padding(10)
        page.Text = caption
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        ' The icon is scaled to 18 by 18 pixels whatever the size of the source SVG.
        page.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)

        ' Filling the page inside its 10-pixel padding leaves a margin around the text on every
        ' side.
        memo.Dock = System.Windows.Forms.DockStyle.Fill
        memo.Name = "Memo" & caption
        memo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        memo.Properties.Appearance.Options.UseFont = True
        memo.Properties.Appearance.Options.UseTextOptions = True
        memo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        memo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        ' Wrapping keeps each line within the memo width, which is why only a vertical scrollbar
        ' is enabled below.
        memo.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        ' Users can scroll through the guidance but cannot alter it.
        memo.Properties.ReadOnly = True
        memo.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
    End Sub

    Private Sub FrmFiscalYearClosingHelp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The text is filled before the tab is chosen, and both steps run once per load. Changing
        ' InitialSection after the form has loaded has no effect until the form is loaded again.
        FillHelpText()
        SelectInitialSection()
    End Sub

    Private Sub FillHelpText()
        ' Each memo receives one section of guidance, and the memo names do not follow the step
        ' order. MemoWorkflow holds step one (choosing the operation), MemoActions holds step two
        ' (new-year data), MemoOpening holds step three (opening balances), MemoWarnings holds
        ' step four (review and execution), and MemoArchive holds the advanced operations and
        ' entry points. Lines are joined with Environment.NewLine, and a doubled NewLine separates
        ' paragraphs.
        MemoWorkflow.Text =
            "الخطوة الأولى — اختيار العملية" & Environment.NewLine & Environment.NewLine &
            "مكانها: معالج إقفال وترحيل السنة ← الصفحة الأولى «اختيار العملية»." & Environment.NewLine & Environment.NewLine &
            "تصفير فقط" & Environment.NewLine &
            "• يبدأ سنة جديدة داخل قاعدة التشغيل الحالية." & Environment.NewLine &
            "• لا ينشئ قاعدة أرشيف للسنة السابقة." & Environment.NewLine &
            "• يحاول إنشاء نسختين احتياطيتين قبل تصفير الحركة." & Environment.NewLine & Environment.NewLine &
            "ترحيل" & Environment.NewLine &
            "• ينشئ قاعدة أرشيف للسنة السابقة أولاً." & Environment.NewLine &
            "• بعد نجاح الأرشيف يبدأ سنة جديدة داخل قاعدة التشغيل." & Environment.NewLine &
            "• لا يمسح حركة قاعدة التشغيل إذا تعذر إنشاء الأرشيف." & Environment.NewLine & Environment.NewLine &
            "يحدد النظام اقتراحاً حسب مكان فتح المعالج: الحسابات الختامية والقوائم المالية تقترح «ترحيل»، والقيد المالي يقترح «تصفير فقط». يمكن تغيير الاختيار من البطاقتين قبل الضغط على «التالي»."

        ' This section also describes the archive fields, which the text says appear only when the
        ' transfer option is chosen.
        MemoActions.Text =
            "الخطوة الثانية — بيانات السنة الجديدة" & Environment.NewLine & Environment.NewLine &
            "مكانها: معالج إقفال وترحيل السنة ← الصفحة الثانية «بيانات السنة الجديدة»." & Environment.NewLine & Environment.NewLine &
            "• الفترة السنوية: الفترة التي تريد فحصها وإقفالها إن كانت معرفة في القوائم المالية." & Environment.NewLine &
            "• بداية السنة الجديدة: أول يوم بعد السنة التي ستغلقها." & Environment.NewLine &
            "• نهاية السنة الجديدة: يحسبها النظام تلقائياً سنة كاملة." & Environment.NewLine & Environment.NewLine &
            "عند اختيار «ترحيل» يظهر قسم قاعدة الأرشيف:" & Environment.NewLine &
            "• قاعدة الأرشيف: اسم قاعدة البيانات التي ستحتفظ بتفاصيل السنة السابقة." & Environment.NewLine &
            "• اسم نشاط الأرشيف: الاسم الذي يظهر في شاشة اختيار الشركة." & Environment.NewLine &
            "• قيد الإقفال داخل الأرشيف: خيار إضافي، وتعذره لا يمنع استخدام أرشيف تم إنشاؤه بصورة سليمة." & Environment.NewLine & Environment.NewLine &
            "عند اختيار «تصفير فقط» لا تظهر بيانات الأرشيف لأنها لا تدخل في هذه العملية."

        ' This section lists the three opening-balance cards and the fallback from one to another
        ' when an entry or stock document cannot be formed.
        MemoOpening.Text =
            "الخطوة الثالثة — إثبات الأرصدة الافتتاحية" & Environment.NewLine & Environment.NewLine &
            "مكانها: معالج إقفال وترحيل السنة ← الصفحة الثالثة «إثبات الأرصدة الافتتاحية»." & Environment.NewLine &
            "يجب اختيار بطاقة واحدة في كل عملية؛ لا يحفظ النظام اختياراً سابقاً." & Environment.NewLine & Environment.NewLine &
            "ترصيد افتتاحي مباشر (دون مستندات)" & Environment.NewLine &
            "• لا ينشئ قيداً افتتاحياً ولا مستند مخزون أول المدة." & Environment.NewLine &
            "• يرحل الحسابات الدائمة إلى أرصدة أول المدة في بطاقات الحسابات ويصفر أرصدة الأصناف." & Environment.NewLine & Environment.NewLine &
            "افتتاح بقيد محاسبي" & Environment.NewLine &
            "• ينشئ قيداً افتتاحياً للحسابات الدائمة." & Environment.NewLine &
            "• لا ينشئ مستند مخزون أول المدة ويصفر أرصدة الأصناف." & Environment.NewLine & Environment.NewLine &
            "افتتاح بقيد محاسبي ومخزون أول المدة" & Environment.NewLine &
            "• ينشئ القيد الافتتاحي ومستندات مخزون أول المدة." & Environment.NewLine &
            "• يستعيد أرصدة الأصناف حسب لقطة الترحيل." & Environment.NewLine & Environment.NewLine &
            "إذا تعذر تكوين قيد متوازن، يعرض النظام التحول إلى الترصيد الافتتاحي المباشر. وإذا تعذر مخزون أول المدة، يعرض التحول إلى الافتتاح بقيد محاسبي. لا ينشئ النظام حساب فرق وهمياً."

        ' This section explains the green, orange and red result categories shown on the review
        ' page.
        MemoWarnings.Text =
            "الخطوة الرابعة — الفحص والتنفيذ" & Environment.NewLine & Environment.NewLine &
            "مكانها: معالج إقفال وترحيل السنة ← الصفحة الرابعة «الفحص والتنفيذ»." & Environment.NewLine & Environment.NewLine &
            "• يعمل الفحص تلقائياً عند دخول الصفحة." & Environment.NewLine &
            "• أعلى الصفحة يظهر ملخص العملية والفترة وأسلوب الافتتاح." & Environment.NewLine &
            "• تظهر أعداد البنود السليمة والتحذيرات والموانع التقنية." & Environment.NewLine &
            "• زر «إعادة الفحص» أسفل جدول النتائج يحدث الفحص دون تنفيذ." & Environment.NewLine &
            "• زر «تنفيذ التصفير» أو «تنفيذ الترحيل» أسفل المعالج يبدأ العملية المختارة." & Environment.NewLine & Environment.NewLine &
            "الأخضر — سليم: يمكن المتابعة." & Environment.NewLine &
            "البرتقالي — تحذير محاسبي: يراجعه المحاسب ويمكنه تجاوزه بسبب مكتوب وإقرار مسؤولية." & Environment.NewLine &
            "الأحمر — مانع تقني: لا توجد عملية آمنة قابلة للتنفيذ، مثل فشل الاتصال أو تكرار عملية مدمرة أو تعذر إنشاء الأرشيف المطلوب." & Environment.NewLine & Environment.NewLine &
            "القوائم المالية والتصنيفات والمخزون والنقد أدوات رقابية وليست مانعاً محاسبياً. قبل التنفيذ تظهر نافذة قرار المحاسب وفيها نتيجة النسخ الاحتياطية وجميع التحذيرات وآثارها."

        ' This section lists the advanced operations and the three screens that open the wizard,
        ' each with its suggested operation.
        MemoArchive.Text =
            "العمليات المتقدمة ونقاط الدخول" & Environment.NewLine & Environment.NewLine &
            "مكانها: الصفحة الأولى «اختيار العملية» ← زر «عمليات متقدمة» أسفل يسار الصفحة." & Environment.NewLine & Environment.NewLine &
            "• استكمال عملية متوقفة: أدخل رقم العملية لاستكمال المرحلة الآمنة التالية دون تكرار المستندات." & Environment.NewLine &
            "• إعادة فتح سنة مؤرشفة: اختر قاعدة الأرشيف واكتب سبباً؛ يأخذ النظام نسخة ثم يعكس قيد الإقفال دون حذفه." & Environment.NewLine &
            "• تجهيز فروق سنة سابقة: أدخل رقم عملية الترحيل ورقم إصدار القوائم المصحح والمعتمد." & Environment.NewLine &
            "• اعتماد قيد فرق سنة سابقة: أدخل رقم التسوية بعد مراجعتها لإنشاء القيد في السنة النشطة." & Environment.NewLine & Environment.NewLine &
            "يمكن فتح المعالج من:" & Environment.NewLine &
            "• الحسابات الختامية ← زر تدوير الأرصدة: يقترح «ترحيل»." & Environment.NewLine &
            "• القيد المالي ← زر القيد الختامي: يقترح «تصفير فقط»." & Environment.NewLine &
            "• القوائم المالية ← زر إقفال السنة: يقترح «ترحيل»." & Environment.NewLine & Environment.NewLine &
            "زر «مساعدة» أسفل المعالج يفتح هذا الدليل على القسم الموافق للخطوة الحالية."
    End Sub

    Private Sub SelectInitialSection()
        ' Trimming and upper-casing make the match ignore spaces and letter case. For example, "
        ' review " becomes "REVIEW" and selects PageWarnings. Every tab except the opening tab
        ' accepts two aliases.
        Select Case InitialSection.Trim().ToUpperInvariant()
            Case "PERIOD", "ACTIONS"
                TabsHelp.SelectedTabPage = PageActions
            Case "OPENING"
                TabsHelp.SelectedTabPage = PageOpening
            Case "REVIEW", "WARNINGS"
                TabsHelp.SelectedTabPage = PageWarnings
            Case "ADVANCED", "ARCHIVE"
                TabsHelp.SelectedTabPage = PageArchive
            ' Any unrecognised key, including the default "OPERATION", falls back to the first
            ' step's tab.
            Case Else
                TabsHelp.SelectedTabPage = PageWorkflow
        End Select
    End Sub
End Class
