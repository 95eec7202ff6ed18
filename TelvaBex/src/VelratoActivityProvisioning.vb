' Turns the list of settings switched on after a save into one result per feature, by walking a
' fixed processing order and calling the handler that the registry holds for each name. Only the
' order-workflow, production-book and marble handlers touch the company database; every other
' entry returns a note in Skipped and creates nothing. Each handler opens its own connection from
' the trimmed connection string, and the marble handler does all of its writes in one serializable
' transaction. Apply turns exceptions into failure results, so one feature failing does not stop
' the rest.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' تهيئة تلقائية للميزات المفعّلة بعد حفظ «إعدادات النظام».
''' إن تعذرت التهيئة لا يُخفَى الخطأ: يوضع نصه في <see cref="VelratoProvisionResult.FailureLine"/>
''' ليظهر في تنبيه عند نجاح الحفظ.
''' </summary>
Public NotInheritable Class VelratoActivityProvisioning

    ' ترتيب المعالجة
    Public Const OrderWorkflow As String = "UseOrderWorkflow"
    Public Const OrderWorkOrder As String = "UseOrderWorkOrder"
    Public Const ExpiryDates As String = "UseItemExpiryDates"
    Public Const Projects As String = "UseProjects"
    Public Const Branches As String = "UseBranches"
    Public Const CostCenters As String = "UseCostCenters"
    Public Const DocumentClassification As String = "DocumentClassificationEnabled"
    Public Const Marble As String = "SystemEdit_Marble"
    Public Const Restaurant As String = "SystemEdit_Resturant"
    Public Const CarShowrooms As String = "SystemEdit_Car"
    Public Const CarServices As String = "SystemEdit_Service"
    Public Const Glass As String = "SystemEdit_Gartefen"
    Public Const Welvezo As String = "SystemEdit_Welvezo"
    Public Const Gallalor As String = "SystemEdit_PelteZa"
    Public Const SubLedger As String = "UseSubLedger"
    Public Const Crm As String = "Crm"
    Public Const HospitalSystemType As String = "SystemType"

    ''' <summary>
    ''' Apply walks this array rather than the caller's list, so this array sets the processing
    ''' order. A name in Registry but missing here would never run. OrderWorkflow comes before
    ''' OrderWorkOrder, so the workflow handler has already run by the time the production-book
    ''' handler reads the workflow flags in the same Apply call.
    ''' </summary>
    Private Shared ReadOnly RegistryOrder As String() = {
        OrderWorkflow, OrderWorkOrder, ExpiryDates, Projects, Branches, CostCenters,
        DocumentClassification, Marble, Restaurant, CarShowrooms, CarServices, Glass,
        Welvezo, Gallalor, SubLedger, Crm, HospitalSystemType
    }

    ''' <summary>
    ''' Lookups ignore case, like the Contains check in Apply. Each handler takes the connection
    ''' string and user number and returns a result. Handlers may throw, and Apply turns the
    ''' exception into a result. The NoOp lambdas carry no logic; the Arabic text becomes the single
    ''' Skipped entry shown to the user.
    ''' </summary>
    Private Shared ReadOnly Registry As New Dictionary(Of String, Func(Of String, Long, VelratoProvisionResult))(StringComparer.OrdinalIgnoreCase) From {
        {OrderWorkflow, AddressOf ProvisionOrderWorkflow},
        {OrderWorkOrder, AddressOf ProvisionOrderWorkOrder},
        {ExpiryDates, Function(cs, user) NoOp(ExpiryDates, "مفتاح فقط؛ تواريخ الصلاحية تُخزَّن في الجداول القائمة ولا يُنشأ شيء")},
        {Projects, Function(cs, user) NoOp(Projects, "مفتاح فقط؛ بلا مشروع = السلوك القديم، وخانة المشروع تظهر من المفتاح نفسه")},
        {Branches, Function(cs, user) NoOp(Branches, "الفرع الرئيسي قائم دومًا (بلا فرع = الرئيسي)، ودفاتر كل فرع وصلاحياته يجهزها معالج «تهيئة الفرع» عند إنشاء الفرع نفسه")},
        {CostCenters, Function(cs, user) NoOp(CostCenters, "مفتاح فقط؛ يُظهر فلاتر وأعمدة مركز التكلفة ولا يُنشأ شيء")},
        {DocumentClassification, Function(cs, user) NoOp(DocumentClassification, "مفتاح فقط؛ خيار «السرية» يظهر من المفتاح نفسه ولا يُنشأ شيء")},
        {Marble, AddressOf ProvisionMarble},
        {Restaurant, Function(cs, user) NoOp(Restaurant, "المفتاح نفسه يشغّل إعداداته الثلاثة عند تفعيله (دمج أصناف الطلبية ومنع اختيار الوحدة التلقائي وإخفاء تفاصيل الفاتورة) ولا يُنشأ شيء")},
        {CarShowrooms, Function(cs, user) NoOp(CarShowrooms, "مفتاح فقط؛ يظهر شاشات معارض السيارات ولا يُنشأ شيء")},
        {CarServices, Function(cs, user) NoOp(CarServices, "مفتاح فقط؛ يظهر شاشات خدمات السيارات ولا يُنشأ شيء")},
        {Glass, Function(cs, user) NoOp(Glass, "مفتاح فقط؛ تخصيص عرض الزجاج يعمل من المفتاح نفسه ولا يُنشأ شيء")},
        {Welvezo, Function(cs, user) NoOp(Welvezo, "مفتاح فقط؛ يضبط نوع النشاط عند تفعيله ولا يُنشأ شيء")},
        {Gallalor, Function(cs, user) NoOp(Gallalor, "مفتاح فقط؛ تخصيص النهضة (أعمدة المساحة والطن) يعمل من المفتاح نفسه ولا يُنشأ شيء")},
        {SubLedger, Function(cs, user) NoOp(SubLedger, "مفتاحه في شاشة إعدادات الأستاذ المساعد نفسها التي تجهّز حساباته معه؛ لا يُشغَّل من «إعدادات النظام»")},
        {Crm, Function(cs, user) NoOp(Crm, "لا مفتاح شركة له (الترخيص وصلاحيات الموظفين)؛ يجهَّز عند أول استعمال تلقائيًا (EnsureReadyForUse)")},
        {HospitalSystemType, Function(cs, user) NoOp(HospitalSystemType, "الإعداد الطبي يفتح تهيئته تلقائيًا بعد كل حفظ (الزر الأخضر في الإعدادات) ولا يحتاج تهيئة إضافية هنا")}
    }

    ''' <summary>
    ''' The private constructor and NotInheritable leave the shared members as the only way in.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' يهيّئ المفاتيح المفعّلة بترتيب المعالجة الثابت
    ''' بغضّ النظر عن ترتيب العناصر في المدخل.
    ''' </summary>
    Public Shared Function Apply(switchedOn As IEnumerable(Of String), connectionString As String, userNo As Long) As List(Of VelratoProvisionResult)
        ' A null input gives an empty list, not an exception, so a save with nothing switched on
        ' reports nothing.
        Dim results As New List(Of VelratoProvisionResult)
        If switchedOn Is Nothing Then Return results
        ' Duplicate names in the input are harmless: each registered setting is visited once, at
        ' most one result is added per setting, and unknown input names are simply ignored.
        For Each settingName As String In RegistryOrder
            If Not switchedOn.Contains(settingName, StringComparer.OrdinalIgnoreCase) Then Continue For
            Dim handler As Func(Of String, Long, VelratoProvisionResult) = Nothing
            If Not Registry.TryGetValue(settingName, handler) Then Continue For
            Dim result As VelratoProvisionResult
            Try
                ' A null connection string becomes "", so handlers only need to test for empty,
                ' which they do before opening a connection.
                result = handler.Invoke((If(connectionString, "")).Trim(), userNo)
            Catch ex As InvalidOperationException
                ' This branch catches any InvalidOperationException from the handler, including
                ' each handler's own empty-connection guard, not only database errors.
                result = New VelratoProvisionResult With {.SettingName = settingName, .Failure = ex}
                ' فشل الدورة تلقائيًا: يُترك التفعيل للمعالج.
                ' باقي الميزات: لا تفعيل صامت بلا تهيئة فعلية.
                If String.Equals(settingName, OrderWorkflow, StringComparison.OrdinalIgnoreCase) Then
                    ' For OrderWorkflow the result is not marked Failed and gets no FailureLine;
                    ' FallbackToWizard is set so the caller can open the wizard instead of raising
                    ' an alert.
                    result.FallbackToWizard = True
                Else
                    result.Failed = True
                    result.FailureLine = "تعذرت تهيئة " & FeatureCaption(settingName) & " تلقائيًا؛ افتح " & WhereToComplete(settingName) & " لإكمالها."
                End If
            Catch ex As Exception
                ' Every other exception type, such as a SqlException from Open or a query, marks
                ' the result Failed for every setting, OrderWorkflow included, with the same
                ' caption and location text built by FeatureCaption and WhereToComplete.
                result = New VelratoProvisionResult With {
                    .SettingName = settingName,
                    .Failed = True,
                    .Failure = ex,
                    .FailureLine = "تعذرت تهيئة " & FeatureCaption(settingName) & " تلقائيًا؛ افتح " & WhereToComplete(settingName) & " لإكمالها."
                }
            End Try
            results.Add(result)
        Next
        Return results
    End Function

    ''' <summary>
    ''' Runs the workflow setup service with its proposed plan, narrowed to the administration
    ''' group, unless some sheet already has the workflow flag.
    ''' </summary>
    Private Shared Function ProvisionOrderWorkflow(connectionString As String, userNo As Long) As VelratoProvisionResult
        Dim result As New VelratoProvisionResult With {.SettingName = OrderWorkflow}
        If connectionString = "" Then Throw New InvalidOperationException("لا يتوفر اتصال بقاعدة الشركة.")

        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            Dim activeBooks As Integer
            ' Counts non-deleted sheets flagged for the workflow. Any count above zero is taken to
            ' mean an earlier setup ran, so the service is not called again.
            Using count As New SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.TblSheet WHERE ISNULL(OrderWorkflow,0)=1 AND ISNULL(Del,0)<>1", connection)
                activeBooks = Convert.ToInt32(count.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
            ' The connection is closed by the Using block before Propose, which takes the
            ' connection string and is given no open connection.
            If activeBooks > 0 Then
                result.Skipped.Add("الدورة مهيّأة مسبقًا")
                result.StatusLine = "دورة الأوامر جاهزة مسبقًا. للتعديل افتح «تهيئة الدورة»."
                Return result
            End If
        End Using

        ' افتراضيات آمنة: تُمنح صلاحيات الدورة لمجموعة الإدارة (رقم 1) فقط إن لم تكن
        ' ممنوحة مسبقًا؛ وأي مجموعة أخرى تُمنح من المعالج بعد التفعيل.
        Dim plan = VelratoOrderWorkflowSetupService.Propose(connectionString)
        For Each group In plan.Groups
            ' Example: groups 1 (not yet granted) and 4 give Include true for 1 only. If group 1
            ' is already granted, no group is included, yet the books in the plan are still
            ' executed.
            group.Include = group.GroupNo = 1L AndAlso Not group.AlreadyGranted
        Next
        Dim outcome = VelratoOrderWorkflowSetupService.Execute(connectionString, plan, userNo)
        ' Created lists the created books, then the marked books, then one joined line of granted
        ' groups, and only when at least one group was granted.
        result.Created.AddRange(outcome.BooksCreated)
        result.Created.AddRange(outcome.BooksMarked)
        If outcome.GroupsGranted.Count > 0 Then
            result.Created.Add("صلاحيات الدورة: " & String.Join("، ", outcome.GroupsGranted))
        End If
        result.StatusLine = "جُهّزت دورة الأوامر بالإعدادات الافتراضية، وصلاحياتها لمجموعة الإدارة. لمنح بقية المجموعات أو للتعديل افتح «تهيئة الدورة»."
        Return result
    End Function

    ''' <summary>
    ''' يحدد دفتر استلام الإنتاج للأنشطة الصناعية (مصنع/مشغل) تلقائيًا
    ''' إن وُجد في الشركة مرشح واحد آمن.
    ''' </summary>
    Private Shared Function ProvisionOrderWorkOrder(connectionString As String, userNo As Long) As VelratoProvisionResult
        ' Each gate that fails adds a Skipped reason and returns without calling the setup
        ' service. Only the last two gates also set a StatusLine.
        Dim result As New VelratoProvisionResult With {.SettingName = OrderWorkOrder}
        If connectionString = "" Then Throw New InvalidOperationException("لا يتوفر اتصال بقاعدة الشركة.")

        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            ' Reads the workflow flags on the already open connection; the second argument is
            ' passed as Nothing.
            Dim flags = VelratoOrderWorkflowSettings.Read(connection, Nothing)
            If Not flags.Enabled Then
                result.Skipped.Add("دورة الأوامر مطفأة")
                Return result
            End If
            ' Only SystemType values 2 and 3 go on; any other value, including 0, is skipped.
            If flags.SystemType <> 2L AndAlso flags.SystemType <> 3L Then
                result.Skipped.Add("النشاط غير صناعي")
                Return result
            End If
            ' An already chosen production sheet is never replaced.
            If flags.ProductionSheet > 0 Then
                result.Skipped.Add("دفتر الإنتاج محدد سابقًا")
                Return result
            End If
            Dim documentCount As Integer
            ' Counts non-deleted workflow sheets with DocumentType 16. Zero or one lets the
            ' handler go on; two or more stop it, leaving the choice to the user so no sheet is
            ' picked at random.
            Using count As New SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.TblSheet WHERE DocumentType=16 AND ISNULL(Del,0)<>1 AND ISNULL(OrderWorkflow,0)=1", connection)
                documentCount = Convert.ToInt32(count.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
            If documentCount > 1 Then
                result.Skipped.Add("أكثر من دفتر استلام في الدورة")
                result.StatusLine = "يوجد أكثر من دفتر استلام في الدورة؛ اختر «دفتر استلام الإنتاج» من «إعدادات النظام»."
                Return result
            End If
        End Using

        Dim plan = VelratoOrderWorkflowSetupService.Propose(connectionString)
        ' The first book the plan flags as IsProductionBook is used; FirstOrDefault gives Nothing
        ' when none is flagged.
        Dim production = plan.Books.FirstOrDefault(Function(book) book.IsProductionBook)
        ' A missing candidate creates nothing.
        If production Is Nothing Then
            result.Skipped.Add("لا مرشح آمن")
            result.StatusLine = "لا يوجد دفتر «إذن استلام» في الشركة؛ أنشئه من «الدفاتر» ثم اختر «دفتر استلام الإنتاج» في «إعدادات النظام»."
            Return result
        End If

        ' دفتر الإنتاج وحده يدخل في الخطة.
        plan.Purchases = False
        plan.Sales = True
        For Each book In plan.Books
            book.Include = book.IsProductionBook
        Next
        ' لا تُمنح صلاحيات لأي مجموعة تلقائيًا هنا.
        For Each group In plan.Groups
            group.Include = False
        Next
        ' The outcome of Execute is not read; Created reports the chosen book's trimmed name
        ' whatever the service did.
        VelratoOrderWorkflowSetupService.Execute(connectionString, plan, userNo)
        result.Created.Add(production.Name.Trim())
        result.Skipped.Add("الحساب المقابل = «تحت التشغيل» (افتراضي)")
        result.StatusLine = "حُدِّد «دفتر استلام الإنتاج» تلقائيًا: " & production.Name.Trim() & "."
        Return result
    End Function

    ''' <summary>
    ''' Sets the marble journal sheet and the labour expense account on the company settings row,
    ''' each only when it is still zero. Anything that cannot be found is collected in missing for
    ''' the status line.
    ''' </summary>
    Private Shared Function ProvisionMarble(connectionString As String, userNo As Long) As VelratoProvisionResult
        Dim result As New VelratoProvisionResult With {.SettingName = Marble}
        If connectionString = "" Then Throw New InvalidOperationException("لا يتوفر اتصال بقاعدة الشركة.")

        Dim missing As New List(Of String)
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            ' Both columns must exist, or the handler returns with a Skipped note and no
            ' StatusLine before any transaction starts, so older databases are left untouched.
            Using check As New SqlClient.SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'MarbleExpenseTreeID') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting',N'MarbleJournalSheetID') IS NOT NULL THEN 1 ELSE 0 END", connection)
                If Convert.ToInt32(check.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then
                    result.Skipped.Add("أعمدة إعدادات الرخام غير موجودة بعد")
                    Return result
                End If
            End Using

            ' The serializable transaction, together with the UPDLOCK,HOLDLOCK read below, makes a
            ' second concurrent save wait on the settings row. Both settings are committed
            ' together or not at all.
            Using transaction = connection.BeginTransaction(System.Data.IsolationLevel.Serializable)
                Dim companyID As Long = 0
                Dim expenseTreeID As Long = 0
                Dim journalBookID As Long = 0

                ' The company row is the lowest IDNumber with ProgGroupNo 0 or null; null columns
                ' read as 0, meaning not set.
                Using command As New SqlClient.SqlCommand("SELECT TOP(1) IDNumber, ISNULL(MarbleExpenseTreeID,0), ISNULL(MarbleJournalSheetID,0) FROM dbo.TblProgSetting WITH(UPDLOCK,HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", connection, transaction)
                    Using reader = command.ExecuteReader()
                        If reader.Read() Then
                            companyID = Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture)
                            expenseTreeID = Convert.ToInt64(reader.GetValue(1), CultureInfo.InvariantCulture)
                            journalBookID = Convert.ToInt64(reader.GetValue(2), CultureInfo.InvariantCulture)
                        End If
                    End Using
                End Using

                ' This early return skips Commit, so disposing the transaction rolls it back;
                ' nothing has been written yet at this point anyway.
                If companyID <= 0 Then
                    result.Skipped.Add("صف إعدادات الشركة غير موجود")
                    Return result
                End If

                If journalBookID > 0 Then
                    result.Skipped.Add("دفتر القيود محدد سابقًا")
                Else
                    Dim journalBookName As String = ""
                    ' The candidate is the lowest SheetID with DocumentType 11 that is not deleted
                    ' and has a non-empty TblNoName. With no such sheet, journalBookID stays 0 and
                    ' the journal book goes to missing.
                    Using command As New SqlClient.SqlCommand("SELECT TOP(1) SheetID, SheetName FROM dbo.TblSheet WHERE DocumentType=11 AND ISNULL(Del,0)<>1 AND ISNULL(TblNoName,N'')<>N'' ORDER BY SheetID", connection, transaction)
                        Using reader = command.ExecuteReader()
                            If reader.Read() Then
                                journalBookID = Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture)
                                journalBookName = Convert.ToString(reader.GetValue(1), CultureInfo.InvariantCulture).Trim()
                            End If
                        End Using
                    End Using

                    If journalBookID > 0 Then
                        ' The extra ISNULL(MarbleJournalSheetID,0)=0 condition keeps an update
                        ' from overwriting a value set in the meantime.
                        Using update As New SqlClient.SqlCommand("UPDATE dbo.TblProgSetting SET MarbleJournalSheetID=@book WHERE IDNumber=@id AND ISNULL(MarbleJournalSheetID,0)=0", connection, transaction)
                            update.Parameters.Add("@book", SqlDbType.BigInt).Value = journalBookID
                            update.Parameters.Add("@id", SqlDbType.BigInt).Value = companyID
                            update.ExecuteNonQuery()
                        End Using
                        result.Created.Add("دفتر القيود: " & journalBookName)
                    Else
                        missing.Add("دفتر القيود")
                    End If
                End If

                If expenseTreeID > 0 Then
                    result.Skipped.Add("حساب مصروف المصنعيات محدد سابقًا")
                Else
                    Dim expenseAccountCreatedNow As Boolean = False
                    ' Returns the account's TreeID, or 0 when any of its checks fails. createdNow
                    ' tells apart a new account from a reused one for the Created text.
                    expenseTreeID = EnsureMarbleExpenseAccount(connection, transaction, userNo, expenseAccountCreatedNow)
                    If expenseTreeID > 0 Then
                        Using update As New SqlClient.SqlCommand("UPDATE dbo.TblProgSetting SET MarbleExpenseTreeID=@tree WHERE IDNumber=@id AND ISNULL(MarbleExpenseTreeID,0)=0", connection, transaction)
                            update.Parameters.Add("@tree", SqlDbType.BigInt).Value = expenseTreeID
                            update.Parameters.Add("@id", SqlDbType.BigInt).Value = companyID
                            update.ExecuteNonQuery()
                        End Using
                        result.Created.Add("حساب مصروف المصنعيات: " & MarbleExpenseAccountName & If(expenseAccountCreatedNow, " (أُنشئ)", " (موجود)"))
                    Else
                        missing.Add("حساب مصروف المصنعيات")
                    End If
                End If

                ' The single Commit covers both updates and any inserted account.
                transaction.Commit()
            End Using
        End Using

        ' When both settings were already set, Created is empty and no StatusLine is set; only the
        ' Skipped notes remain.
        If missing.Count = 0 Then
            If result.Created.Count > 0 Then
                result.StatusLine = "جُهّز نشاط الرخام: " & String.Join("، ", result.Created) & ". للتعديل افتح «إعدادات الرخام» من شريط الفواتير."
            End If
        Else
            ' Missing items are joined with the Arabic conjunction, e.g. both missing gives the
            ' two labels separated by " و".
            result.StatusLine = "نشاط الرخام: حدّد " & String.Join(" و", missing) & " من زر «إعدادات الرخام» في شريط الفواتير قبل اعتماد أول فاتورة رخام."
        End If
        Return result
    End Function

    ''' <summary>
    ''' The same name is used to find an existing account, to name a new one, and in the Created
    ''' text, so changing it stops earlier accounts from being reused.
    ''' </summary>
    Public Const MarbleExpenseAccountName As String = "مصنعيات الفنيين"

    ''' <summary>
    ''' Finds or creates a leaf account named MarbleExpenseAccountName under the parent account
    ''' stored in TblTreeStatic.TreeID_Masrof. Every gate that fails returns 0 and writes nothing.
    ''' It must run inside the caller's transaction, which owns the app lock.
    ''' </summary>
    Private Shared Function EnsureMarbleExpenseAccount(connection As SqlConnection, transaction As SqlTransaction, userNo As Long, ByRef createdNow As Boolean) As Long
        createdNow = False
        Dim marbleStaticTreeID As Long = 0
        ' The query goes through sp_executesql so the batch still compiles when the table or
        ' column is absent; in that case it returns 0.
        Using command As New SqlClient.SqlCommand("IF OBJECT_ID(N'dbo.TblTreeStatic',N'U') IS NULL OR COL_LENGTH(N'dbo.TblTreeStatic',N'TreeID_Masrof') IS NULL SELECT CONVERT(bigint,0) ELSE EXEC sys.sp_executesql N'SELECT TOP(1) CONVERT(bigint,ISNULL(TreeID_Masrof,0)) FROM dbo.TblTreeStatic'", connection, transaction)
            Dim current As Object = command.ExecuteScalar()
            If current IsNot Nothing AndAlso Not IsDBNull(current) Then marbleStaticTreeID = Convert.ToInt64(current, CultureInfo.InvariantCulture)
        End Using
        If marbleStaticTreeID <= 0 Then Return 0

        ' An exclusive app lock owned by the transaction, keyed by the parent TreeID, serialises
        ' account creation under the same parent; it is released at commit or rollback. A negative
        ' return code means the lock was not granted within 15 seconds, so the method returns 0.
        Using command As New SqlClient.SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; SELECT @r;", connection, transaction)
            command.Parameters.Add("@res", SqlDbType.NVarChar, 255).Value = "Velrato:MarbleExpenseAccount:" & marbleStaticTreeID.ToString(CultureInfo.InvariantCulture)
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) < 0 Then Return 0
        End Using

        ' Reuses the lowest TreeID among non-deleted children with the exact name that have no
        ' live children of their own; createdNow stays false in that case.
        Using command As New SqlClient.SqlCommand("SELECT TOP(1) t.TreeID FROM dbo.TblTree t WHERE t.TreeParentID=@root AND t.TreeName=@name AND ISNULL(t.Del,0)<>1 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree child WHERE child.TreeParentID=t.TreeID AND ISNULL(child.Del,0)<>1) ORDER BY t.TreeID", connection, transaction)
            command.Parameters.Add("@root", SqlDbType.BigInt).Value = marbleStaticTreeID
            command.Parameters.Add("@name", SqlDbType.NVarChar, 200).Value = MarbleExpenseAccountName
            Dim current As Object = command.ExecuteScalar()
            If current IsNot Nothing AndAlso Not IsDBNull(current) Then Return Convert.ToInt64(current, CultureInfo.InvariantCulture)
        End Using

        Dim parentNum As String = ""
        Dim treeType As String = ""
        Dim parentLevel As Long = 0
        Dim currencyID As Long = 0
        Dim parentFound As Boolean = False
        Using command As New SqlClient.SqlCommand("SELECT TreeNum, TreeType, TreeLevel, ISNULL(TreeCurrID,0) FROM dbo.TblTree WHERE TreeID=@root AND ISNULL(Del,0)<>1", connection, transaction)
            command.Parameters.Add("@root", SqlDbType.BigInt).Value = marbleStaticTreeID
            Using reader = command.ExecuteReader()
                If reader.Read() Then
                    parentFound = True
                    parentNum = If(reader.IsDBNull(0), "", Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture)).Trim()
                    treeType = If(reader.IsDBNull(1), "", Convert.ToString(reader.GetValue(1), CultureInfo.InvariantCulture))
                    parentLevel = If(reader.IsDBNull(2), 0L, Convert.ToInt64(reader.GetValue(2), CultureInfo.InvariantCulture))
                    currencyID = Convert.ToInt64(reader.GetValue(3), CultureInfo.InvariantCulture)
                End If
            End Using
        End Using
        ' Example: a parent at level 8 gives the new account level 9, which is allowed; a parent
        ' at level 9 would give 10, so the method returns 0. A missing parent or an empty parent
        ' number also returns 0.
        If Not parentFound OrElse parentNum = "" OrElse parentLevel + 1 > 9 Then Return 0

        ' If the parent account already has non-deleted rows in TblQaid, no child is added under
        ' it.
        Using command As New SqlClient.SqlCommand("SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblQaid WHERE TreeID=@root AND ISNULL(Del,0)<>1) THEN 1 ELSE 0 END", connection, transaction)
            command.Parameters.Add("@root", SqlDbType.BigInt).Value = marbleStaticTreeID
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1 Then Return 0
        End Using

        Dim lastNum As String = ""
        ' Sorting by length first makes "52100" rank above "5299", which a plain text sort would
        ' not. UPDLOCK,HOLDLOCK keep the sibling range locked until commit.
        Using command As New SqlClient.SqlCommand("SELECT TOP(1) TreeNum FROM dbo.TblTree WITH (UPDLOCK,HOLDLOCK) WHERE TreeParentID=@root AND ISNULL(TreeNum,N'')<>N'' ORDER BY LEN(TreeNum) DESC, TreeNum DESC", connection, transaction)
            command.Parameters.Add("@root", SqlDbType.BigInt).Value = marbleStaticTreeID
            Dim current As Object = command.ExecuteScalar()
            If current IsNot Nothing AndAlso Not IsDBNull(current) Then lastNum = Convert.ToString(current, CultureInfo.InvariantCulture).Trim()
        End Using

        Dim suffix As String = "1"
        If lastNum <> "" Then
            ' Sibling numbers must extend the parent number. Example: parent "52" and last child
            ' "5207" give rest "07", then 8, padded to "08", giving the new number "5208".
            If Not lastNum.StartsWith(parentNum, StringComparison.Ordinal) Then Return 0
            Dim rest As String = lastNum.Substring(parentNum.Length)
            Dim number As Long
            ' NumberStyles.None accepts digits only. An empty rest (a child numbered the same as
            ' its parent) or non-digits gives 0, and the Long.MaxValue check stops the increment
            ' from overflowing.
            If Not Long.TryParse(rest, NumberStyles.None, CultureInfo.InvariantCulture, number) OrElse number = Long.MaxValue Then Return 0
            ' PadLeft never truncates: rest "99" becomes "100", giving "52100".
            suffix = (number + 1).ToString(CultureInfo.InvariantCulture).PadLeft(rest.Length, "0"c)
        End If

        Dim newNum As String = parentNum & suffix
        ' The probe checks the whole table, deleted rows included, so a number already in use
        ' anywhere stops creation.
        Using probe As New SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.TblTree WHERE TreeNum=@num", connection, transaction)
            probe.Parameters.Add("@num", SqlDbType.NVarChar, 100).Value = newNum
            If Convert.ToInt32(probe.ExecuteScalar(), CultureInfo.InvariantCulture) <> 0 Then Return 0
        End Using

        ' A parent with currency 0 or null falls back to the company settings currency, read from
        ' the same row the marble handler uses.
        If currencyID <= 0 Then
            Using command As New SqlClient.SqlCommand("SELECT TOP(1) ISNULL(CurrID,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", connection, transaction)
                Dim current As Object = command.ExecuteScalar()
                If current IsNot Nothing AndAlso Not IsDBNull(current) Then currencyID = Convert.ToInt64(current, CultureInfo.InvariantCulture)
            End Using
        End If
        ' OUTPUT INTO a table variable hands back the new TreeID from the same batch. The dotted
        ' number joins the parent number and suffix with "-", e.g. "52-08"; the remaining columns
        ' get fixed literals.
        Using insert As New SqlClient.SqlCommand("DECLARE @created TABLE(ID bigint); INSERT dbo.TblTree(TreeParentID,TreeNum,TreeNumDoted,TreeName,TreeType,TreeLevel,TreeMelsavel,MelsavelFirstMa,MelsavelFirstDa,TreeCurrID,TreeCostID,HideTree,IsMa,IsDa,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.TreeID INTO @created VALUES(@parent,@num,@dotted,@name,@type,@level,0,0,0,@currency,0,0,1,1,@user,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0); SELECT ID FROM @created;", connection, transaction)
            insert.Parameters.Add("@parent", SqlDbType.BigInt).Value = marbleStaticTreeID
            insert.Parameters.Add("@num", SqlDbType.NVarChar, 100).Value = newNum
            insert.Parameters.Add("@dotted", SqlDbType.NVarChar, 200).Value = parentNum & "-" & suffix
            insert.Parameters.Add("@name", SqlDbType.NVarChar, 200).Value = MarbleExpenseAccountName
            insert.Parameters.Add("@type", SqlDbType.NVarChar, 50).Value = treeType
            insert.Parameters.Add("@level", SqlDbType.BigInt).Value = parentLevel + 1
            insert.Parameters.Add("@currency", SqlDbType.BigInt).Value = currencyID
            insert.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            createdNow = True
            Return Convert.ToInt64(insert.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Results from this helper are never Failed and have no StatusLine; the reason is their only
    ''' content.
    ''' </summary>
    Private Shared Function NoOp(name As String, because As String) As VelratoProvisionResult
        Dim result As New VelratoProvisionResult With {.SettingName = name}
        result.Skipped.Add(because)
        Return result
    End Function

    ''' <summary>
    ''' اسم الميزة المعروض (للتنبيه عند فشل التهيئة).
    ''' </summary>
    Private Shared Function FeatureCaption(name As String) As String
        ' Apply always passes one of the RegistryOrder constants, so exact matching is enough
        ' here. Settings without their own case, which includes every NoOp setting not listed, get
        ' the generic caption.
        Select Case name
            Case OrderWorkflow, OrderWorkOrder : Return "دورة الأوامر"
            Case ExpiryDates : Return "تواريخ الصلاحية"
            Case Projects : Return "المشاريع"
            Case Branches : Return "الفروع"
            Case CostCenters : Return "مراكز التكلفة"
            Case DocumentClassification : Return "سرية المستندات"
            Case Marble : Return "نشاط الرخام"
            Case Else : Return "الميزة"
        End Select
    End Function

    ''' <summary>
    ''' الموضع الذي تُكمَل منه تهيئة الميزة يدويًا.
    ''' </summary>
    Private Shared Function WhereToComplete(name As String) As String
        ' Only the workflow settings and Marble have a specific place; every other setting points
        ' to the system settings screen.
        Select Case name
            Case OrderWorkflow, OrderWorkOrder : Return "«تهيئة الدورة» من «إعدادات النظام»"
            Case Marble : Return "«إعدادات الرخام» من شريط الفواتير"
            Case Else : Return "«إعدادات النظام»"
        End Select
    End Function


End Class
