''' <summary>
''' Shows a read-only, tabbed help window for the financial statements screen, with one tab per
''' topic. On Load, FillHelpText writes fixed Arabic guidance into each tab's MemoEdit.
''' SelectInitialSection then brings forward the tab named by InitialSection, so a caller that wants
''' help opened on a given topic sets that property before the form loads. ConfigureHelpPage, with
''' LoadSvg, turns a tab page and its memo into a docked, wrapped, read-only text area with an SVG
''' icon taken from the form's resources. The only state these steps share is InitialSection and the
''' designer-created tab and memo controls.
''' </summary>
Public Class FrmFinancialStatementsHelp
    ''' <summary>
    ''' Read only in the Load handler, so changing it after the form has loaded does not switch
    ''' tabs; this default, like any unrecognised value, opens the workflow tab.
    ''' </summary>
    Public Property InitialSection As String = "WORKFLOW"

    ''' <summary>
    ''' The resource holds SVG markup as text, and SvgImage is built from a stream rather than a
    ''' string, so the text is encoded as UTF-8 bytes and wrapped in a memory stream. A key with no
    ''' resource returns Nothing, and the byte conversion then throws.
    ''' </summary>
    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        Dim svg As String = resources.GetString(key)
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(svg)))
    End Function

    ''' <summary>
    ''' Places the memo inside the page and styles both; caption supplies the visible tab text and
    ''' the control names, and iconKey selects the SVG resource used as the tab icon.
    ''' </summary>
    Private Sub ConfigureHelpPage(ByVal page As DevExpress.XtraTab.XtraTabPage,
                                  ByVal memo As DevExpress.XtraEditors.MemoEdit,
                                  ByVal caption As String,
                                  ByVal iconKey As String,
                                  ByVal resources As System.ComponentModel.ComponentResourceManager)
        page.Controls.Add(memo)
        ' Names are derived from caption, so a caption of Notes gives PageNotes and MemoNotes; two
        ' pages with the same caption would end up with the same control names.
        page.Name = "Page" & caption
        page.Text = caption
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        ' The icon is drawn at a fixed 18 by 18 pixels whatever size the SVG itself declares.
        page.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        ' Fill docking makes the memo resize with the page, so the text area always covers the
        ' whole tab.
        memo.Dock = System.Windows.Forms.DockStyle.Fill
        memo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        ' The Use flags make DevExpress apply the font and text options set here instead of the
        ' inherited appearance; without them these settings have no visible effect.
        memo.Properties.Appearance.Options.UseFont = True
        memo.Properties.Appearance.Options.UseTextOptions = True
        memo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        memo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        ' Near/top alignment with wrapping lets long paragraphs flow down the page, which is why
        ' only a vertical scroll bar is enabled below.
        memo.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        ' Read-only stops users from changing the help text, while the memo can still scroll.
        memo.Properties.ReadOnly = True
        memo.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        memo.Name = "Memo" & caption
    End Sub

    ''' <summary>
    ''' The text is filled before the tab is selected, so the chosen page already holds its content
    ''' when it becomes visible.
    ''' </summary>
    Private Sub FrmFinancialStatementsHelp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FillHelpText()
        SelectInitialSection()
    End Sub

    ''' <summary>
    ''' Gives each of the seven memos a fixed block of help text; nothing is read from data, and
    ''' every menu path is written as screen, button and tab names joined by arrows.
    ''' </summary>
    Private Sub FillHelpText()
        ' The position text explains the assets = liabilities + equity check and where the account
        ' classification is set.
        MemoPosition.Text =
"قائمة المركز المالي

تعرض ما تملكه المنشأة وما عليها في تاريخ نهاية الفترة: الأصول المتداولة وغير المتداولة، الالتزامات المتداولة وغير المتداولة، ثم حقوق الملكية.

شرط المطابقة الأساسي: إجمالي الأصول = إجمالي الالتزامات + إجمالي حقوق الملكية. يعتمد التقرير على أرصدة الحسابات بالقيمة الأساسية حتى تاريخ نهاية الفترة، وعلى تصنيف الحسابات المعتمد في شاشة الإعداد.

مكان الإعداد: شاشة القوائم المالية ← زر الإعدادات (أيقونة الترس في يسار الشريط السفلي) ← تبويب «تصنيف الحسابات». من هذا التبويب يحدد تصنيف المركز المالي للحساب الأب أو الفرع، مع إمكانية تجاوز التصنيف الموروث للفرع.

مكان التفاصيل: تبويب «قائمة المركز المالي» في الشاشة الرئيسية؛ انقر نقراً مزدوجاً على البند لفتح شاشة «تفاصيل بند القائمة المالية» وعرض الحسابات والقيود المكونة له. إذا ظهر حساب غير مصنف أو فرق في المعادلة، انتقل إلى تبويب «ملاحظات المراجعة» ثم افتح الحساب بالنقر المزدوج لمعالجة تصنيفه."

        ' The performance text states that opening entries are excluded from the period result and
        ' that the chosen standard profile changes only the order and labels of the lines.
        MemoPerformance.Text =
"قائمة الربح أو الخسارة والدخل الشامل الآخر

تعرض حركة الفترة، ولا تدخل فيها قيود الافتتاح ضمن نتيجة النشاط. تجمع الإيرادات والمصروفات بحسب ملف العرض المختار، ثم تعرض ربح أو خسارة الفترة وبنود الدخل الشامل الآخر وإجمالي الدخل الشامل.

يجب أن يطابق صافي الربح الحركة المسجلة في قائمة التغيرات في حقوق الملكية، وأن يطابق إجمالي الدخل الشامل أثره في حقوق الملكية. اختيار ملف المعيار يغيّر ترتيب وتسميات البنود، ولا ينشئ قيوداً أو تقديرات محاسبية جديدة.

مكان الإعداد: شاشة القوائم المالية ← زر الإعدادات (أيقونة الترس في يسار الشريط السفلي) ← تبويب «تصنيف الحسابات». راجع تصنيف الأداء والدخل الشامل لكل حساب. مكان التفاصيل: تبويب «قائمة الدخل والدخل الشامل»؛ انقر نقراً مزدوجاً على البند لعرض الحسابات والقيود المكونة له."

        ' The equity text points to the panel on the details screen where an unclear equity
        ' movement is given a type.
        MemoEquity.Text =
"قائمة التغيرات في حقوق الملكية

تربط رصيد الافتتاح برصيد الإقفال لكل مكون من مكونات حقوق الملكية. وتشمل المساهمات، المسحوبات، التوزيعات، التحويلات بين المكونات، ربح الفترة، والدخل الشامل الآخر.

مكان إعداد الحسابات: شاشة القوائم المالية ← زر الإعدادات (أيقونة الترس في يسار الشريط السفلي) ← تبويب «تصنيف الحسابات»، ثم حدد مكون حقوق الملكية المناسب.

مكان تصنيف الحركة المبهمة: تبويب «التغيرات في حقوق الملكية» ← انقر نقراً مزدوجاً على البند ← شاشة «تفاصيل بند القائمة المالية» ← لوحة «تصنيف حركة حقوق الملكية» أعلى شاشة التفاصيل، ثم اختر نوع الحركة واحفظه. يجب أن يطابق رصيد الإقفال إجمالي حقوق الملكية في قائمة المركز المالي."

        ' The cash flow text lists the conditions that block preparation and approval: missing
        ' cash accounts, unclassified movements, or a difference between the cash balance and the
        ' statement.
        MemoCashFlow.Text =
"قائمة التدفقات النقدية بالطريقة المباشرة

تعرض المقبوضات والمدفوعات ضمن الأنشطة التشغيلية والاستثمارية والتمويلية، وأثر فروق العملة، ثم صافي التغير ورصيد النقد أول وآخر الفترة.

يجب أولاً تحديد حسابات النقد وما في حكمه وتصنيف الحسابات المقابلة. التحويلات الداخلية بين الخزائن والمصارف لا تظهر كتدفق خارجي. القيود المركبة توزّع على الحسابات المقابلة مع بقاء مجموع التفاصيل مطابقاً لصافي حركة النقد.

مكان الإعداد: شاشة القوائم المالية ← تبويب «قائمة التدفقات النقدية» ← زر «تصنيف التدفقات» (أيقونة النقد في يسار الشريط السفلي). تفتح شاشة «إعداد تصنيف حسابات التدفقات النقدية» لتحديد النقد والنشاط وبيان التجميع.

مكان التفاصيل: انقر نقراً مزدوجاً على أي بند في تبويب التدفقات لفتح شاشة تفاصيل التدفقات وعرض الداخل والخارج وصافي الحركة والقيود المكونة؛ ومنها استخدم زر «فتح القيد المالي» في يمين الشريط السفلي. يمنع الإعداد والاعتماد عند فقد حسابات النقد، وجود حركة غير مصنفة، أو فرق بين رصيد النقد والقائمة."

        MemoNotes.Text =
"الإيضاحات والسياسات المحاسبية

تكمل الإيضاحات الأرقام الظاهرة في القوائم وتشرح السياسات والأحكام والمعلومات المطلوبة. بعض الجداول يولدها النظام من الحسابات المصنفة، أما النصوص المهنية فيستكملها المحاسب.

مكان التحرير: شاشة القوائم المالية ← زر الإعدادات (أيقونة الترس في يسار الشريط السفلي) ← تبويب «الإيضاحات»، أو تبويب «الإيضاحات والسياسات» في الشاشة الرئيسية ثم النقر المزدوج على الإيضاح المطلوب.

كل إفصاح مطلوب يجب أن يكون مكتملاً، أو يعلّم «لا ينطبق» مع ذكر السبب. النظام لا ينشئ تلقائياً تقديرات القيمة العادلة أو الانخفاض أو الضرائب المؤجلة أو الاستمرارية أو الالتزامات المحتملة، ولا يختلق حقائق غير مسجلة."

        ' Bullets are plain characters inside the string, since the memo shows unformatted text;
        ' the list order matches the priority that the text itself describes.
        MemoDiagnostics.Text =
"التشخيصات والمطابقات

مكانها: شاشة القوائم المالية ← تبويب «ملاحظات المراجعة». تعرض الصفحة ما يمنع حفظ القوائم أو اعتمادها أولاً (بمبلغه وما المطلوب فعله)، ثم الملاحظات المحاسبية التي يمكن تجاوزها، ثم المعلومات. عالج البنود بحسب الأولوية التالية:
• ميزان القيود.
• الحسابات والحركات غير المصنفة.
• معادلة المركز المالي.
• صافي الربح والدخل الشامل بين الأداء وحقوق الملكية.
• إجمالي حقوق الملكية بين القائمتين.
• النقد بين المركز المالي والتدفقات.
• فترة المقارنة والإيضاحات المطلوبة.

ينفذ النظام أيضاً اختبار مطابقة داخلياً عند كل تحديث للمسودة. يقارن صافي النتيجة وإجمالي المركز المالي مع حساب الأرباح والخسائر والميزانية في شاشة «الحسابات الختامية»، ويختبر رصيد أول الفترة + صافي التدفق = رصيد آخر الفترة ثم يطابقه مع بند النقد في المركز المالي. أي فرق يظهر هنا ويمنع الإعداد والاعتماد.

انقر نقراً مزدوجاً على سطر التشخيص الذي يحتوي رقم حساب؛ تفتح شاشة «إعداد القوائم المالية» مباشرة على تبويب «تصنيف الحسابات» والحساب المطلوب عند توفره. أما أخطاء الإيضاحات فتعالج من زر الإعدادات ← تبويب «الإيضاحات»، وأخطاء التدفقات من زر «تصنيف التدفقات».

المعاينة والتفاصيل متاحتان دائماً لمعالجة السبب، لكن الإعداد والاعتماد يتوقفان إلى أن تصبح المطابقات صحيحة."

        ' The workflow text backs the default page; it holds steps one to nine plus the notes on
        ' the filters, the buttons and the permissions.
        MemoWorkflow.Text =
"ترتيب العمل المعتمد

1. تعريف الفترة والمقارنة: شاشة القوائم المالية ← زر الإعدادات (أيقونة الترس، يسار الشريط السفلي) ← تبويب «الفترات المالية».
2. تصنيف الحسابات: زر الإعدادات ← تبويب «تصنيف الحسابات»؛ راجع المركز المالي والأداء والدخل الشامل ومكون حقوق الملكية.
3. تصنيف التدفقات: تبويب «قائمة التدفقات النقدية» ← زر «تصنيف التدفقات» (أيقونة النقد، يسار الشريط السفلي).
4. استكمال الإيضاحات: زر الإعدادات ← تبويب «الإيضاحات»، أو انقر نقراً مزدوجاً على الإيضاح في تبويب «الإيضاحات والسياسات».
5. تحديث المسودة: زر «عرض» في يمين الشريط السفلي.
6. معالجة الملاحظات: تبويب «ملاحظات المراجعة»؛ مرتبة بالأهم أولاً، وانقر نقراً مزدوجاً على السطر للوصول إلى الحساب أو الإيضاح عند توفره.
7. حفظ نسخة ثابتة: زر «حفظ مسودة» في يمين الشريط السفلي.
8. اعتماد النسخة: زر «اعتماد» في يمين الشريط السفلي، ويتطلب صلاحية الاعتماد.
9. الإخراج اللاحق: زر «طباعة معتمد» في يمين الشريط السفلي، أو زر «نسخة جديدة» في يساره إذا وجدت تعديلات لاحقة.

أدوات الفلاتر العلوية

• الفترة المالية: تختار السنة أو الفترة المؤقتة؛ تُفتح الشاشة افتراضياً على السنة المالية الجارية.
• النسخة: تعرض «مسودة (لم تُعتمد)» وهي الأرقام الحالية من القيود، والنسخ المحفوظة والمعتمدة.
• من تاريخ وإلى تاريخ: يعرضان حدود الفترة المختارة.
• ملف المعيار: يبين ملف العرض المطبق على الفترة.
• وحدة العرض: تعرض القيم بالوحدة أو بالآلاف دون تغيير القيود.
• الأسطر: خيار «إخفاء الأسطر الصفرية» (مفعّل افتراضياً) يخفي على الشاشة الأسطر التي أرقامها كلها صفر، والإجماليات تبقى.
• السطر السفلي: يبين هل المعروض مسودة أو نسخة محفوظة أو معتمدة، وأهم مانع قائم.
• عمود فترة المقارنة يختفي تلقائياً عندما لا توجد أرقام للفترة السابقة.

أزرار يمين الشريط السفلي

• عرض: يعيد حساب المسودة من القيود الحالية.
• حفظ مسودة: يحفظ نسخة ثابتة ويحفظ بصمة القيود.
• اعتماد: يعتمد النسخة المحفوظة دون تعديل النسخة السابقة.
• طباعة مسودة: تطبع القوائم وعليها «مسودة غير معتمدة»، ومعها الفرق إن كان المركز المالي غير متوازن.
• طباعة معتمد: تطبع النسخة المعتمدة والمطابقة فقط؛ كل قائمة في صفحة جديدة بعنوانها.
• تصدير إكسل: يصدّر القائمة المعروضة في التبويب الحالي إلى ملف إكسل.

أزرار يسار الشريط السفلي

• نسخة جديدة: تنشئ مراجعة جديدة ولا تعدّل النسخة المعتمدة السابقة.
• استيراد: يفتح شاشة استيراد المقارنة لقراءة قاعدة السنة السابقة دون الكتابة فيها.
• إعداد التدفق: يفتح إعداد تصنيف حسابات التدفقات النقدية.
• الإعدادات: تفتح إعداد الفترات وتصنيف الحسابات والإيضاحات.
• إقفال السنة: يفتح معالج إقفال السنة وترحيل أرصدتها.
• شرح: يفتح هذا الدليل على القسم المرتبط بالتبويب الحالي.

النقر المزدوج على بنود القوائم يعرض الحسابات والقيود المكونة، وعلى الإيضاح يفتح تحريره، وعلى سطر في «ملاحظات المراجعة» يفتح الحساب أو الإيضاح المعني عند توفره.

تنبيه مهني: النظام لا ينشئ تقديرات أو إفصاحات أو حقائق محاسبية غير مسجلة. يجب على المحاسب أو المراجع استكمال الأحكام المهنية ومراجعتها قبل الاعتماد.

صلاحية فتح الشاشة مستقلة عن صلاحيتي الإعداد والاعتماد. امتلاك زر القوائم يسمح بالعرض وطباعة المسودة فقط، ما لم تمنح الصلاحيات الإضافية صراحة."

        ' Step ten is appended with two line breaks, leaving a blank line before it; this must run
        ' after the assignment to MemoWorkflow.Text above, or that assignment would overwrite it.
        MemoWorkflow.Text &= vbCrLf & vbCrLf &
"10. إقفال السنة بعد الاعتماد: شاشة القوائم المالية ← زر «إقفال السنة أو ترحيلها» (أيقونة إنشاء سنة في يسار الشريط السفلي) ← معالج إقفال وترحيل السنة. زر «فحص» في يمين شريط المعالج لا يكتب قيوداً، ويعرض تعارض بداية السنة أو البصمة أو التصنيفات. بعد نجاح الفحص اختر «ترحيل وفتح سنة بقاعدة مستقلة» لإنشاء القيد الختامي في الأرشيف والقيد الافتتاحي في قاعدة التشغيل، أو «إقفال السنة داخل نفس القاعدة» لإنشاء القيد الختامي فقط.

يمكن الوصول إلى المعالج نفسه من الحسابات الختامية ← زر «تدوير الأرصدة» لمسار القاعدة المستقلة، ومن القيد المالي ← زر «قيد ختامي» لمسار نفس القاعدة. الزران لا ينفذان منطقاً منفصلاً."
    End Sub

    ''' <summary>
    ''' Maps InitialSection to a tab page; a null value is treated as empty, and the value is
    ''' trimmed and upper-cased, so Nothing, an empty string or any unknown name lands on the
    ''' workflow page.
    ''' </summary>
    Private Sub SelectInitialSection()
        Dim selectedPage As DevExpress.XtraTab.XtraTabPage
        ' For example, " cashFlow " becomes "CASHFLOW" and selects PageCashFlow, while "Cash Flow"
        ' keeps its inner space, matches no case and falls to PageWorkflow; invariant upper-casing
        ' keeps the match independent of the user's culture.
        Select Case If(InitialSection, "").Trim().ToUpperInvariant()
            Case "POSITION" : selectedPage = PagePosition
            Case "PERFORMANCE" : selectedPage = PagePerformance
            Case "EQUITY" : selectedPage = PageEquity
            Case "CASHFLOW" : selectedPage = PageCashFlow
            Case "NOTES" : selectedPage = PageNotes
            Case "DIAGNOSTICS" : selectedPage = PageDiagnostics
            Case Else : selectedPage = PageWorkflow
        End Select
        ' Assigning SelectedTabPage switches the visible tab; every branch above sets
        ' selectedPage, so it is never Nothing here.
        TabsHelp.SelectedTabPage = selectedPage
    End Sub
End Class
