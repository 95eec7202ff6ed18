' Prepares a medical database for hospital use from two embedded JSON templates, a base pack and a
' supplemental clinical pack. It creates or repairs chart-of-accounts entries, department types,
' departments with their specialty modules, item categories and catalog items, then records each
' template's applied version and hash. Preview and Apply share one validation chain: schema,
' system type, stored template state, then a dry run of every account and catalog step, so Preview
' reports the failures Apply would hit without writing anything. Apply repeats that chain inside a
' serializable transaction under an application lock and builds accounts before departments, and
' departments before items. A map table links every template key to the row it produced, so reruns
' skip mapped rows and leave alone the ones the user deleted.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
''' <summary>
''' Version-controlled template applier for the Hospital edition.
'''
''' It never deletes rows. Re-running it simply repairs references and adds missing
''' hospital structures, so clinics can continue selecting their existing service lists.
''' </summary>
Public NotInheritable Class HospitalBootstrapService
    ''' <summary>
    ''' Compared with TblProgSetting.SystemType by ValidateMedicalDatabase. Preview, Apply,
    ''' SaveClinicType and SaveClinic all refuse to run unless the first general settings row holds
    ''' this value.
    ''' </summary>
    Public Const MedicalSystemType As Integer = 6
    ''' <summary>
    ''' Stored as TemplateKey in the state and map tables and also required inside the embedded base
    ''' JSON. Rows written for the base pack are looked up under this key, so changing it would hide
    ''' every earlier mapping from ReadMap and every stored state from ReadState.
    ''' </summary>
    Public Const TemplateKey As String = "Hospital2026"
    ''' <summary>
    ''' Keeps the supplemental pack's map and state rows separate from the base pack's.
    ''' EnsureDepartment, EnsureCatalogItems and SaveState receive it explicitly when working on
    ''' that pack.
    ''' </summary>
    Public Const SupplementalTemplateKey As String = "HospitalClinicalSupplement2026-09"

    Private Const TemplateResource As String = "TelvaBex.HospitalBootstrapTemplate.json"
    Private Const SupplementalTemplateResource As String = "TelvaBex.HospitalClinicalSupplementTemplate.json"
    ''' <summary>
    ''' Resource name passed to sp_getapplock by Apply, SaveClinicType and SaveClinic, so their
    ''' writes never interleave on one database. The lock is owned by the transaction and is
    ''' released at commit or rollback.
    ''' </summary>
    Private Const BootstrapLock As String = "Sila:HospitalBootstrap"
    ''' <summary>
    ''' Account number that the hospital revenue branch must carry directly under the revenue root.
    ''' EnsureHospitalRevenueBranch creates the branch with this number, and the validation rejects
    ''' an account with this number that sits elsewhere or has another name.
    ''' </summary>
    Private Const HospitalRevenueBranchNumber As String = "44"
    Private Const HospitalRevenueBranchName As String = "العيادات"
    ''' <summary>
    ''' Lazy runs ReadTemplate once, on first access to Value, in its default thread-safe mode. If
    ''' validation throws, the exception is cached and every later access rethrows it, so a bad
    ''' embedded resource fails each call the same way.
    ''' </summary>
    Private Shared ReadOnly TemplateData As New Lazy(Of HospitalBootstrapTemplate)(AddressOf ReadTemplate)
    ''' <summary>
    ''' Same lazy pattern for the supplemental pack. Apply reads its Value before it checks
    ''' includeCatalog, on every run that reaches the write stage, so a failing supplemental
    ''' resource also stops a base-only setup.
    ''' </summary>
    Private Shared ReadOnly SupplementalTemplateData As New Lazy(Of HospitalBootstrapTemplate)(AddressOf ReadSupplementalTemplate)

    ''' <summary>
    ''' Every member is Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Returns a private copy so callers cannot accidentally mutate the embedded template.</summary>
    Public Shared Function LoadTemplate() As HospitalBootstrapTemplate
        ' Round-trips the cached template through JSON text, producing a fresh object graph. Its
        ' lists can be edited without touching the cached instance that Apply and Preview use.
        Return JsonConvert.DeserializeObject(Of HospitalBootstrapTemplate)(
            JsonConvert.SerializeObject(TemplateData.Value))
    End Function

    ''' <summary>
    ''' Same serialize-then-deserialize copy for the supplemental pack.
    ''' </summary>
    Public Shared Function LoadSupplementalTemplate() As HospitalBootstrapTemplate
        Return JsonConvert.DeserializeObject(Of HospitalBootstrapTemplate)(
            JsonConvert.SerializeObject(SupplementalTemplateData.Value))
    End Function

    ''' <summary>
    ''' Reads the embedded base template and rejects it unless its shape is exactly the expected
    ''' one. It checks the key and version, exact counts of department types, departments, items and
    ''' source rows, nine base departments, and unique keys. Every item and department must also
    ''' refer to entries that exist. Any failure throws, and Lazy then caches the exception.
    ''' </summary>
    Private Shared Function ReadTemplate() As HospitalBootstrapTemplate
        Using stream As Stream = GetType(HospitalBootstrapService).Assembly.
                GetManifestResourceStream(TemplateResource)
            ' GetManifestResourceStream returns Nothing when the resource name is absent from the
            ' assembly. This check turns that case into a readable error instead of a null
            ' reference further down.
            If stream Is Nothing Then Throw New InvalidOperationException("ملف قالب المستشفى غير موجود في نسخة البرنامج.")
            Using reader As New StreamReader(stream, Encoding.UTF8)
                Dim template = JsonConvert.DeserializeObject(Of HospitalBootstrapTemplate)(
                    reader.ReadToEnd())
                ' Counts are checked exactly rather than as minimums, so a template with one extra
                ' or one missing item is rejected as incomplete and Apply cannot run.
                If template Is Nothing OrElse template.TemplateKey <> TemplateKey OrElse
                   template.Version <> 2 OrElse
                   template.DepartmentTypes Is Nothing OrElse
                   template.DepartmentTypes.Count <> 10 OrElse
                   template.Departments Is Nothing OrElse
                   template.Departments.Count <> 32 OrElse
                   template.Items Is Nothing OrElse template.Items.Count <> 1604 OrElse
                   template.SourceRowCount <> 1556 Then
                    Throw New InvalidOperationException("قالب بيانات المستشفى غير مكتمل.")
                End If

                ' Keys are compared ordinally, matching the Ordinal dictionaries Apply builds from
                ' them. Without this check, a duplicate department key would make
                ' departmentAccounts.Add throw in the middle of the transaction, and duplicate
                ' item keys would share one map entry.
                If template.Departments.Where(Function(d) d.IsBase).Count <> 9 OrElse
                    template.Items.Select(Function(i) i.Key).Distinct(StringComparer.Ordinal).Count <> template.Items.Count OrElse
                   template.DepartmentTypes.Select(Function(t) t.Key).Distinct(StringComparer.Ordinal).Count <> 10 OrElse
                   template.Departments.Select(Function(d) d.Key).Distinct(StringComparer.Ordinal).Count <> 32 Then
                    Throw New InvalidOperationException("قالب بيانات المستشفى يحتوي مفاتيح غير صالحة.")
                End If

                ' Each item must name a department present in this template and use one of the
                ' three kinds that CategoryDefinitions maps to a category. EnsureCatalogItems
                ' indexes the categories dictionary by Kind, so an unknown kind would otherwise
                ' fail only during item creation.
                For Each item In template.Items
                    If String.IsNullOrWhiteSpace(item.Key) OrElse
                       String.IsNullOrWhiteSpace(item.Name) OrElse
                       item.Price < 0 OrElse
                       Not template.Departments.Any(Function(d) d.Key = item.DepartmentKey) OrElse
                       Not {"Service", "Operation", "Lab"}.Contains(item.Kind) Then
                        Throw New InvalidOperationException("بند غير صالح داخل قالب المستشفى: " & item.Key)
                    End If
                Next
                ' Each department's TypeKey must resolve to a template department type. Apply
                ' looks up the type binding with the dictionary indexer, which throws on a missing
                ' key.
                For Each departmentType In template.Departments
                    If String.IsNullOrWhiteSpace(departmentType.TypeKey) OrElse
                       Not template.DepartmentTypes.Any(Function(t) t.Key = departmentType.TypeKey) Then
                        Throw New InvalidOperationException("نوع قسم غير صالح داخل قالب المستشفى: " & departmentType.Key)
                    End If
                Next
                Return template
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Validates the supplemental pack the same way, but with its own fixed counts and four base
    ''' departments. Every item needs an English name, the Operation kind is not allowed, and every
    ''' price must be exactly zero.
    ''' </summary>
    Private Shared Function ReadSupplementalTemplate() As HospitalBootstrapTemplate
        Using stream As Stream = GetType(HospitalBootstrapService).Assembly.
                GetManifestResourceStream(SupplementalTemplateResource)
            If stream Is Nothing Then Throw New InvalidOperationException(
                "ملف الخدمات الطبية الإضافية غير موجود في نسخة البرنامج.")
            Using reader As New StreamReader(stream, Encoding.UTF8)
                Dim template = JsonConvert.DeserializeObject(Of HospitalBootstrapTemplate)(reader.ReadToEnd())
                If template Is Nothing OrElse template.TemplateKey <> SupplementalTemplateKey OrElse
                   template.Version <> 1 OrElse template.DepartmentTypes Is Nothing OrElse
                   template.DepartmentTypes.Count <> 2 OrElse template.Departments Is Nothing OrElse
                   template.Departments.Count <> 7 OrElse template.Items Is Nothing OrElse
                   template.Items.Count <> 36 OrElse template.SourceRowCount <> 36 Then
                    Throw New InvalidOperationException("حزمة الخدمات الطبية الإضافية غير مكتملة.")
                End If
                If template.Departments.Where(Function(d) d.IsBase).Count <> 4 OrElse
                   template.Items.Select(Function(i) i.Key).Distinct(StringComparer.Ordinal).Count <> template.Items.Count OrElse
                   template.DepartmentTypes.Select(Function(t) t.Key).Distinct(StringComparer.Ordinal).Count <> 2 OrElse
                   template.Departments.Select(Function(d) d.Key).Distinct(StringComparer.Ordinal).Count <> 7 Then
                    Throw New InvalidOperationException("حزمة الخدمات الطبية الإضافية تحتوي مفاتيح غير صالحة.")
                End If
                For Each item In template.Items
                    ' Price must equal zero here, whereas the base pack only forbids negative
                    ' prices. Because UnitSalePrice and ItemSar are taken from item.Price, every
                    ' supplemental item is created without a price.
                    If String.IsNullOrWhiteSpace(item.Key) OrElse String.IsNullOrWhiteSpace(item.Name) OrElse
                       String.IsNullOrWhiteSpace(item.EnglishName) OrElse item.Price <> 0D OrElse
                       Not template.Departments.Any(Function(d) d.Key = item.DepartmentKey) OrElse
                       Not {"Service", "Lab"}.Contains(item.Kind) Then
                        Throw New InvalidOperationException(
                            "بند غير صالح داخل حزمة الخدمات الطبية الإضافية: " & item.Key)
                    End If
                Next
                For Each department In template.Departments
                    If String.IsNullOrWhiteSpace(department.TypeKey) OrElse
                       Not template.DepartmentTypes.Any(Function(t) t.Key = department.TypeKey) Then
                        Throw New InvalidOperationException(
                            "نوع قسم غير صالح داخل حزمة الخدمات الطبية الإضافية: " & department.Key)
                    End If
                Next
                Return template
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reports the base pack's stored state, but folds the supplemental pack into CatalogReady: the
    ''' catalog counts as ready only when both the base catalog and the supplemental pack are fully
    ''' applied. It opens its own connection and reads without a transaction or lock.
    ''' </summary>
    Public Shared Function GetState(ByVal connectionString As String) _
            As HospitalBootstrapState
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim baseState = ReadState(connection, Nothing, TemplateKey)
            ' The supplement state is consulted only when the base is complete. Otherwise
            ' CatalogReady is returned exactly as stored for the base pack.
            If baseState.BaseReady AndAlso baseState.CatalogReady Then
                Dim supplementState = ReadState(connection, Nothing, SupplementalTemplateKey)
                baseState.CatalogReady = supplementState.BaseReady AndAlso supplementState.CatalogReady
            End If
            Return baseState
        End Using
    End Function

    ''' <summary>
    ''' When the state table does not exist yet, a freshly constructed state is returned without any
    ''' query, so callers work on databases that have not been upgraded.
    ''' </summary>
    Private Shared Function ReadState(ByVal connection As SqlConnection,
                                      ByVal transaction As SqlTransaction,
                                      Optional ByVal sourceTemplateKey As String = "Hospital2026") _
            As HospitalBootstrapState
        Dim state As New HospitalBootstrapState
        If Not TableExists(connection, transaction, "TblHospitalTemplateState") Then Return state
        Dim dt = Query(connection, transaction,
            "SELECT BaseReady,CatalogReady,TemplateVersion,SourceSha256 " &
            "FROM dbo.TblHospitalTemplateState WHERE TemplateKey=@key AND ISNULL(Del,0)<>1",
            P("@key", sourceTemplateKey))
        ' Soft-deleted rows are ignored. Two live rows for one key are treated as an error rather
        ' than picking one of them.
        If dt.Rows.Count > 1 Then Throw New InvalidOperationException(
            "يوجد تكرار في سجل تجهيز المستشفى.")
        If dt.Rows.Count = 1 Then
            ' Flags are read through Number, so a NULL column reads as 0 and therefore false.
            ' TemplateVersion goes through Number first for the same reason.
            state.BaseReady = Number(dt.Rows(0)("BaseReady")) = 1
            state.CatalogReady = Number(dt.Rows(0)("CatalogReady")) = 1
            state.TemplateVersion = Convert.ToInt32(Number(dt.Rows(0)("TemplateVersion")), CultureInfo.InvariantCulture)
            state.SourceSha256 = Convert.ToString(dt.Rows(0)("SourceSha256"))
        End If
        Return state
    End Function

    ''' <summary>
    ''' Runs Apply's validation chain on a fresh connection with no transaction and no lock, and
    ''' writes nothing. CanApply is set True only after every check passes. Any exception is caught,
    ''' and its message becomes both a conflict entry and the result message.
    ''' </summary>
    Public Shared Function Preview(ByVal connectionString As String,
                                   ByVal includeCatalog As Boolean) As HospitalBootstrapPreview
        Dim result As New HospitalBootstrapPreview
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' The schema is checked first because later queries read the template-state, map
                ' and catalog tables. includeCatalog widens the set of required tables.
                ValidateSchema(connection, Nothing, includeCatalog)
                ValidateMedicalDatabase(connection, Nothing)
                ' Preview is intentionally strict but read-only.
                Dim baseState = ReadState(connection, Nothing, TemplateKey)
                Dim supplementState = ReadState(connection, Nothing, SupplementalTemplateKey)
                ' A stored state from another version or hash throws here, so Preview refuses to
                ' continue over a differently applied template, just as Apply does.
                ValidateTemplateState(baseState, TemplateData.Value)
                If includeCatalog Then ValidateTemplateState(supplementState, SupplementalTemplateData.Value)
                ' The base counts as complete when BaseReady is set and, if the catalog was
                ' requested, CatalogReady too. For example, a base-only earlier run followed by a
                ' catalog preview gives baseComplete False, which triggers the full setup
                ' validation with catalog checks.
                Dim baseComplete = baseState.BaseReady AndAlso
                    (Not includeCatalog OrElse baseState.CatalogReady)
                Dim supplementComplete = Not includeCatalog OrElse
                    (supplementState.BaseReady AndAlso supplementState.CatalogReady)
                result.AlreadyApplied = baseComplete AndAlso supplementComplete
                ' Dry-run checks cover only the parts still to do, following the same branches as
                ' Apply. An already-applied database is therefore not rejected over later manual
                ' edits to clinics or items.
                If Not baseComplete Then ValidateSetup(connection, Nothing, includeCatalog)
                If includeCatalog AndAlso Not supplementComplete Then _
                    ValidateSupplementSetup(connection, Nothing)
                result.CanApply = True
                result.Message = If(result.AlreadyApplied,
                    "تم تجهيز هذا القالب من قبل؛ لن تتغير البيانات أو الأسعار.",
                    If(includeCatalog,
                       "تجهيز الحسابات وأنواع الأقسام: 36 قسماً و1640 بنداً (582 خدمة، 707 عمليات، 351 تحليلاً). تحتوي الحزمة الإضافية 36 بنداً دون سعر للمراجعة.",
                       "تجهيز الحسابات الخمسة والعيادات الأساسية التسع مع حساب لكل عيادة، دون استيراد الخدمات والأسعار."))
            End Using
        Catch ex As Exception
            result.Conflicts.Add(ex.Message)
            result.Message = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Performs the setup in one serializable transaction: lock, revalidate, create accounts,
    ''' department types, and departments with modules. With includeCatalog it continues with the
    ''' supplemental departments, categories, catalog items and lab templates, and it finally saves
    ''' state. Any failure rolls everything back, zeroes the counters in the result and reports the
    ''' stage reached. Failures that happen before the transaction exists get a different message
    ''' prefix.
    ''' </summary>
    Public Shared Function Apply(ByVal connectionString As String,
                                 ByVal includeCatalog As Boolean,
                                 ByVal userId As Long) _
            As HospitalBootstrapResult
        Dim result As New HospitalBootstrapResult
        ' Names the step for the failure message. EnsureCatalogItems updates it ByRef for each
        ' item, so a failure points at the source sheet, row and name.
        Dim stage = "التحقق"
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' XACT_ABORT is set on the connection before the transaction starts. Any runtime
                ' SQL error inside the transaction then dooms the whole transaction instead of
                ' only ending the failing statement.
                Execute(connection, Nothing, "SET XACT_ABORT ON")
                ' Serializable isolation keeps the ranges read by existence checks and number
                ' generation locked until commit, so a row found absent cannot appear before this
                ' transaction inserts it.
                Using transaction As SqlTransaction =
                        connection.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        ' The lock is taken before any read, so two Apply calls, or Apply and a
                        ' manual clinic save, cannot interleave. The call waits up to 15 seconds
                        ' before failing.
                        AcquireLock(connection, transaction, BootstrapLock)
                        ValidateSchema(connection, transaction, includeCatalog)
                        ValidateMedicalDatabase(connection, transaction)
                        Dim baseState = ReadState(connection, transaction, TemplateKey)
                        Dim supplementState = ReadState(connection, transaction, SupplementalTemplateKey)
                        ValidateTemplateState(baseState, TemplateData.Value)
                        If includeCatalog Then ValidateTemplateState(supplementState, SupplementalTemplateData.Value)
                        Dim baseComplete = baseState.BaseReady AndAlso
                            (Not includeCatalog OrElse baseState.CatalogReady)
                        Dim supplementComplete = Not includeCatalog OrElse
                            (supplementState.BaseReady AndAlso supplementState.CatalogReady)
                        ' When both parts are complete, nothing is created. For catalog requests
                        ' the lab-template step still runs; the transaction then commits and the
                        ' result is flagged AlreadyApplied.
                        If baseComplete AndAlso supplementComplete Then
                            If includeCatalog Then _
                                LabDefaultCatalogService.Ensure(connection, transaction, userId,
                                    TemplateData.Value, SupplementalTemplateData.Value)
                            transaction.Commit()
                            result.Success = True
                            result.AlreadyApplied = True
                            result.Message = "سبق تجهيز هذه البيانات. لم يتم تغيير أي سجل أو سعر."
                            Return result
                        End If
                        ' Validation is repeated inside the lock and the transaction, so changes
                        ' made between Preview and Apply are caught before any write.
                        If Not baseComplete Then ValidateSetup(connection, transaction, includeCatalog)
                        If includeCatalog AndAlso Not supplementComplete Then _
                            ValidateSupplementSetup(connection, transaction)
                        ' The currency is read once and reused for every account and item created
                        ' in this run.
                        Dim currency = CurrentCurrency(connection, transaction)

                        stage = "الحسابات"
                        ' Creates or completes the fixed hospital accounts and the revenue branch.
                        ' It returns the group account under which every department-type account
                        ' is placed.
                        Dim hospitalAccountId = EnsureHospitalAccounts(
                            connection, transaction, userId, currency, result)
                        ' DefaultStore can return 0, in which case new clinics are inserted with
                        ' StoreID 0.
                        Dim storeId = DefaultStore(connection, transaction, userId)
                        Dim departmentAccounts = New Dictionary(Of String, Long)(StringComparer.Ordinal)
                        Dim template = TemplateData.Value
                        Dim typeBindings = New Dictionary(Of String, DepartmentTypeBinding)(StringComparer.Ordinal)
                        ' Department types are resolved in template SortOrder, which fixes the
                        ' order in which their new accounts receive numbers under the group
                        ' account.
                        For Each departmentType In template.DepartmentTypes.OrderBy(Function(t) t.SortOrder)
                            typeBindings.Add(departmentType.Key,
                                EnsureDepartmentType(connection, transaction, departmentType,
                                    hospitalAccountId, currency, userId, result))
                        Next
                        ' Without includeCatalog only the base departments are set up; with it,
                        ' every template department is.
                        For Each department In template.Departments.Where(
                                Function(d) includeCatalog OrElse d.IsBase)
                            stage = "العيادة: " & department.Name
                            Dim binding = typeBindings(department.TypeKey)
                            Dim clinicId = EnsureDepartment(
                                connection, transaction, department, binding.TypeID,
                                binding.AccountID, storeId, currency, userId, result)
                            ' An id of 0 (a mapped clinic that was deleted) is still recorded, so
                            ' EnsureCatalogItems can skip that clinic's items instead of failing
                            ' on a missing key.
                            departmentAccounts.Add(department.Key, clinicId)
                            If clinicId > 0 Then EnsureModules(connection, transaction, clinicId, binding.TypeID, department.ModuleKeys, userId)
                        Next
                        Dim supplementDepartmentAccounts = New Dictionary(Of String, Long)(StringComparer.Ordinal)
                        Dim supplementTemplate = SupplementalTemplateData.Value
                        If includeCatalog Then
                            ' A supplemental type that shares a key with a base type reuses the
                            ' base binding instead of being resolved again.
                            For Each departmentType In supplementTemplate.DepartmentTypes.OrderBy(Function(t) t.SortOrder)
                                If Not typeBindings.ContainsKey(departmentType.Key) Then _
                                    typeBindings.Add(departmentType.Key,
                                        EnsureDepartmentType(connection, transaction, departmentType,
                                            hospitalAccountId, currency, userId, result))
                            Next
                            For Each department In supplementTemplate.Departments
                                stage = "العيادة الإضافية: " & department.Name
                                Dim binding = typeBindings(department.TypeKey)
                                Dim clinicId = EnsureDepartment(
                                    connection, transaction, department, binding.TypeID,
                                    binding.AccountID, storeId, currency, userId, result,
                                    SupplementalTemplateKey)
                                supplementDepartmentAccounts.Add(department.Key, clinicId)
                                If clinicId > 0 Then EnsureModules(connection, transaction, clinicId, binding.TypeID, department.ModuleKeys, userId)
                            Next
                            stage = "تصنيفات الخدمات"
                            Dim categories = New Dictionary(Of String, Long)
                            ' Categories are found or created once per kind and are shared by both
                            ' packs, keyed by Kind.
                            For Each category In CategoryDefinitions()
                                categories.Add(category.Key, EnsureCategory(connection, transaction, category.Value, userId))
                            Next
                            ' Base items are created first, then supplemental items. Each pack
                            ' uses its own department dictionary and template key, while both
                            ' share the categories and the stage variable.
                            EnsureCatalogItems(connection, transaction, template,
                                TemplateKey, departmentAccounts, categories, currency,
                                userId, result, stage)
                            EnsureCatalogItems(connection, transaction, supplementTemplate,
                                SupplementalTemplateKey, supplementDepartmentAccounts, categories, currency,
                                userId, result, stage)
                            stage = "قوالب نتائج المختبر"
                            ' Called only after the items of both packs have been created and
                            ' mapped in this transaction.
                            LabDefaultCatalogService.Ensure(connection, transaction, userId,
                                template, supplementTemplate)
                        End If
                        stage = "حفظ نتيجة التجهيز"
                        ' The base state keeps CatalogReady if a previous run set it, so a
                        ' base-only rerun does not clear an earlier catalog import.
                        SaveState(connection, transaction, includeCatalog OrElse baseState.CatalogReady, userId, TemplateData.Value)
                        ' The supplemental state is written only when the catalog was included,
                        ' and always with CatalogReady True.
                        If includeCatalog Then SaveState(connection, transaction, True, userId, SupplementalTemplateData.Value)

                        transaction.Commit()
                        result.Success = True
                        result.Message = "تم تجهيز المستشفى. الحسابات الجديدة: " &
                            result.CreatedAccounts & "، العيادات الجديدة: " &
                            result.CreatedClinics & "، الخدمات الجديدة: " &
                            result.CreatedItems & "."
                        If includeCatalog Then
                            result.Message &= Environment.NewLine &
                                "الحزمة الإضافية: 36 خدمة وتحليلاً بسعر صفر للمراجعة، إضافة إلى بندي الإسعاف السابقين دون سعر. لم تُنشأ أسعار تخمينية."
                        End If
                    Catch ex As Exception
                        ' Rollback can itself fail once XACT_ABORT has ended the transaction or
                        ' the connection is broken. Those two exception types are swallowed so the
                        ' original error is still the one reported.
                        Try
                            transaction.Rollback()
                        Catch ex2 As InvalidOperationException
                        Catch ex2 As SqlException
                        End Try
                        ' The counters are zeroed because everything they counted has been rolled
                        ' back.
                        result.CreatedAccounts = 0
                        result.CreatedClinics = 0
                        result.CreatedItems = 0
                        result.Message = "لم يتم التجهيز؛ تم إلغاء تغييرات هذه المحاولة. المرحلة: " &
                            stage & Environment.NewLine & ex.Message
                    End Try
                End Using
            End Using
        Catch ex As Exception
            ' Reached for failures outside the inner handler, such as opening the connection,
            ' setting XACT_ABORT or starting the transaction.
            result.Message = "تعذر تجهيز المستشفى: " & ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Compares only a state whose BaseReady is set, so a database that was never set up passes.
    ''' The version must match exactly and the stored hash must equal the template's SourceSha256,
    ''' ignoring case. On a mismatch the method throws rather than overwriting what was applied
    ''' before.
    ''' </summary>
    Private Shared Sub ValidateTemplateState(ByVal state As HospitalBootstrapState,
                                             ByVal template As HospitalBootstrapTemplate)
        If state IsNot Nothing AndAlso state.BaseReady AndAlso
           (state.TemplateVersion <> template.Version OrElse
            Not String.Equals(state.SourceSha256, template.SourceSha256,
                              StringComparison.OrdinalIgnoreCase)) Then
            Throw New InvalidOperationException(
                "يوجد إصدار أقدم من قالب المستشفى في هذه القاعدة. أوقف التحديث " &
                "ونفّذ ترقية مراجعة تحفظ بيانات العميل؛ لن يستبدل البرنامج بياناته تلقائياً.")
        End If
    End Sub

    ''' <summary>
    ''' A hospital prepared on the current medical backbone has system type 6.
    ''' </summary>
    Private Shared Sub ValidateMedicalDatabase(ByVal connection As SqlConnection,
                                               ByVal transaction As SqlTransaction)
        ' If no general settings row exists, Scalar returns Nothing, Number turns it into 0, and
        ' the check fails as a non-medical database.
        If Number(Scalar(connection, transaction,
            "SELECT TOP(1) SystemType FROM dbo.TblProgSetting " &
            "WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")) <> MedicalSystemType Then
            Throw New InvalidOperationException(
                "تجهيز المستشفى متاح للنشاط الطبي فقط في الإعدادات العامة.")
        End If
    End Sub

    ''' <summary>
    ''' Checks columns one at a time through COL_LENGTH and throws on the first missing one, naming
    ''' the table and the column. clinicOnly drops the template-state, map and module tables, which
    ''' manual clinic saves do not use. includeCatalog adds the tables touched by item and
    ''' lab-template creation.
    ''' </summary>
    Private Shared Sub ValidateSchema(ByVal connection As SqlConnection,
                                      ByVal transaction As SqlTransaction,
                                      ByVal includeCatalog As Boolean,
                                      Optional ByVal clinicOnly As Boolean = False)
        Dim required = New Dictionary(Of String, String)
        required.Add("TblProgSetting",
            "IDNumber,SystemType,ProgGroupNo,CurrID")
        required.Add("TblTreeStatic",
            "IDNumber,TreeID_HospitalCompany,TreeID_HospitalDoctor,TreeID_HospitalEiada,TreeID_HospitalOutsideEiada,TreeID_HospitalDoctorNisba")
        required.Add("TblTree", "TreeID,TreeParentID,TreeNum,TreeNumDoted,TreeName," &
            "TreeType,TreeLevel,TreeMelsavel,MelsavelFirstMa,MelsavelFirstDa,TreeCurrID,TreeCostID," &
            "IsMa,IsDa,Del,HideTree,SaveUser,SaveDate,SaveTime,EditUser,EditDate,EditTime")
        required.Add("TblEiada", "EiadaNo,EiadaName,TreeID,EiadaTypeNo,StoreID,AllDocExam," &
            "MostatmerNum,MostatmerNisba,Del,SaveUser,SaveDate,SaveTime,EditUser,EditDate,EditTime")
        required.Add("TblEiadaType", "EiadaTypeNo,EiadaTypeName,TreeID,Del,SaveUser," &
            "SaveDate,SaveTime,EditUser,EditDate,EditTime")
        required.Add("TblCurrency", "CurrID")
        required.Add("TblQaid", "TreeID,Del")
        required.Add("TblStore", "StoreID")
        required.Add("TblUser", "UserNo")
        If Not clinicOnly Then
            required.Add("TblHospitalTemplateState",
                "TemplateKey,TemplateVersion,SourceSha256,BaseReady,CatalogReady," &
                "Del,SaveUser,SaveDate,SaveTime,EditUser,EditDate,EditTime")
            required.Add("TblHospitalTemplateMap",
                "TemplateKey,EntityType,SourceKey,TargetID,Del,SaveUser,SaveDate,SaveTime")
            required.Add("TblMedicalSpecialtyModule",
                "EiadaNo,EiadaTypeNo,ModuleKey,ModuleCaption,IsEnabled,SortOrder," &
                "Del,SaveUser,SaveDate,SaveTime")
        End If
        If includeCatalog Then
            required.Add("TblLabResultTemplate",
                "IDNumber,TemplateName,TemplateTitle,TemplateKind,IsActive," &
                "SaveUser,SaveDate,SaveTime,Del")
            required.Add("TblLabResultTemplateField",
                "IDNumber,TemplateID,FieldKey,FieldLabel,FieldKind,DisplayOrder,IsRequired," &
                "SaveUser,SaveDate,SaveTime,Del")
            required.Add("TblLabServiceTemplateMap",
                "ItemID,TemplateID,SaveUser,SaveDate,SaveTime,Del")
            required.Add("TblItem", "ItemID,ItemCode,ItemCategoryID,ItemName,ItemFullName," &
                "ItemSecondName,EiadaNo,ExamNo,ItemType,ItemSar,ItemSarJ,ItemCurrID,ItemCost,ItemMelsavel," &
                "IsKashf,IsMorajaa,IsRoom,LabMahlolNo,ItemStopPay,ItemStopHaraka,HideItem," &
                "ItemNote,Del,SaveUser,SaveDate,SaveTime")
            required.Add("TblUnity", "UnitID,ItemID,UnitName,UnitKmia,UnitSar,UnitDefult")
            required.Add("TblItemCategory", "CategoryID,CategoryCode,CategoryName,ParentCategoryID,SortOrder,IsActive,IsSystem,Del,SaveUser,SaveDate,SaveTime")
            required.Add("TblItemCodeSeries", "SeriesID,Prefix,Suffix,DigitCount,NextNumber,IsDefault,IsActive,Del")
        End If
        For Each table In required
            For Each column In table.Value.Split(","c)
                If Not ColumnExists(connection, transaction, table.Key, column) Then Throw New InvalidOperationException(
                    "قاعدة البيانات تحتاج تحديثاً قبل التجهيز: " &
                    table.Key & "." & column & ". شغّل ملف تحديث سيلا ثم أعد المحاولة.")
            Next
        Next
    End Sub

    ''' <summary>
    ''' Each entry holds a TblTreeStatic column, an account name, and then the names of its parents
    ''' from the root down. Callers use Skip(2) to get that parent path. An entry whose setting is 0
    ''' gets its account created under the resolved path.
    ''' </summary>
    Private Shared Function AccountDefinitions() As String()()
        Return {
            New String() {"TreeID_HospitalCompany", "شركات التأمين", "الأصول", "الأصول المتداولة"},
            New String() {"TreeID_HospitalDoctor", "الأطباء والفنيين", "الخصوم", "إلتزامات قصيرة الأجل"},
            New String() {"TreeID_HospitalOutsideEiada", "عميل نقدي", "الأصول", "الأصول المتداولة", "مدينون النشاط"}
            }
    End Function

    ''' <summary>
    ''' Selects every column so that CanRelocateAccount and CanRenameClinicAccount can scan all
    ''' TreeID_ settings. Exactly one row is required, because the updates that follow target that
    ''' row by IDNumber.
    ''' </summary>
    Private Shared Function TreeSettings(ByVal connection As SqlConnection,
                                         ByVal transaction As SqlTransaction) As DataRow
        Dim dt = Query(connection, transaction, "SELECT * FROM dbo.TblTreeStatic")
        If dt.Rows.Count <> 1 Then
            Throw New InvalidOperationException(
                "يجب وجود سجل واحد صحيح لإعدادات دليل الحسابات قبل تجهيز المستشفى.")
        End If
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Dry run of the account and catalog writes that Apply would perform; it throws on the first
    ''' conflict. Configured accounts are walked to the root. Missing accounts are checked as new
    ''' children of their intended parent. When that parent does not exist yet either, only the
    ''' predicted level is checked.
    ''' </summary>
    Private Shared Sub ValidateSetup(ByVal connection As SqlConnection,
                                     ByVal transaction As SqlTransaction,
                                     ByVal includeCatalog As Boolean)
        Dim settings = TreeSettings(connection, transaction)
        ' Called only for its exception: a missing or invalid base currency fails validation here.
        CurrentCurrency(connection, transaction)
        Dim accountIds = New Dictionary(Of String, Long)(StringComparer.Ordinal)
        Dim accountLevels = New Dictionary(Of String, Long)(StringComparer.Ordinal)
        For Each account In AccountDefinitions()
            ' A settings value of 0 means not configured. The account will then be created under
            ' its parent path, so that path must resolve and the name must be creatable there.
            Dim id = Number(settings(account(0)))
            If id < 0 Then Throw New InvalidOperationException(
                "رقم حساب غير صالح في إعدادات دليل الحسابات: " & account(0))
            Dim level As Long
            If id > 0 Then
                level = Number(RequireAccount(connection, transaction, id)("TreeLevel"))
            Else
                Dim parentId = ResolvePath(connection, transaction, account.Skip(2))
                ' ExactAccount may return 0 here. ValidateNewAccount then checks either the
                ' existing child account or the level a new child would get.
                id = ExactAccount(connection, transaction, parentId, account(1))
                level = ValidateNewAccount(connection, transaction, parentId, account(1))
            End If
            accountIds.Add(account(0), id)
            accountLevels.Add(account(0), level)
        Next
        Dim hospitalGroupLevel As Long
        ' Returns the group account id, or 0 when the group does not exist yet, and sets
        ' hospitalGroupLevel, which is always 2 after the call.
        Dim hospitalGroupId = ValidateHospitalGroup(
            connection, transaction, settings, hospitalGroupLevel)

        ' The TreeID_HospitalDoctorNisba account has three cases. If configured, it must walk to
        ' the root. If the group exists, a new child under the group is checked. If the group is
        ' still missing, only the predicted level can be checked.
        Dim nisbaAccountId = Number(settings("TreeID_HospitalDoctorNisba"))
        If nisbaAccountId < 0 Then
            Throw New InvalidOperationException("رقم حساب نسب الأطباء غير صالح.")
        ElseIf nisbaAccountId > 0 Then
            RequireAccount(connection, transaction, nisbaAccountId)
        ElseIf hospitalGroupId > 0 Then
            ValidateNewAccount(connection, transaction, hospitalGroupId, "نسب الأطباء")
        Else
            RequireAccountLevel(hospitalGroupLevel + 1)
        End If

        ' Each template department type either already has an account, which must sit directly
        ' under the group when the group exists, or will get a new one under the group. With no
        ' group yet, only level 3 (group level plus one) is checked.
        For Each departmentType In TemplateData.Value.DepartmentTypes
            Dim types = FindClinicTypesByName(connection, transaction,
                departmentType.Name)
            If types.Rows.Count = 1 AndAlso Number(types.Rows(0)("TreeID")) > 0 Then
                Dim typeAccount = RequireAccount(connection, transaction,
                    Number(types.Rows(0)("TreeID")))
                If hospitalGroupId > 0 AndAlso
                   Number(typeAccount("TreeParentID")) <> hospitalGroupId Then
                    Throw New InvalidOperationException(
                        "حساب نوع القسم ليس تحت حساب الأقسام والعيادات: " &
                        departmentType.Name)
                End If
            ElseIf hospitalGroupId > 0 Then
                ValidateNewAccount(connection, transaction,
                    hospitalGroupId, departmentType.Name)
            Else
                RequireAccountLevel(hospitalGroupLevel + 1)
            End If
        Next
        ' Validate the complete assignment chain before any write. The apply transaction repeats
        ' this proof inside its lock so concurrent/manual data changes cannot be overwritten.
        Dim pendingServiceCount As Integer = 0
        ' Follows the same lookup as EnsureDepartment. A mapped clinic is read by id and skipped
        ' if it is gone or soft-deleted; an unmapped one is found by normalized name.
        For Each department In TemplateData.Value.Departments.Where(
            Function(d) includeCatalog OrElse d.IsBase)
            Dim clinicId = ReadMap(connection, transaction, "Department", department.Key, TemplateKey)
            Dim clinicDetails As DataTable
            If clinicId > 0 Then
                clinicDetails = Query(connection, transaction,
                    "SELECT EiadaNo,EiadaName,TreeID,Del FROM dbo.TblEiada WHERE EiadaNo=@id",
                    P("@id", clinicId))
                If clinicDetails.Rows.Count = 0 Then Continue For
                If Number(clinicDetails.Rows(0)("Del")) = 1 Then Continue For
            Else
                clinicDetails = FindClinicsByName(
                    connection, transaction, department.Name)
            End If
            Dim templateType = TemplateData.Value.DepartmentTypes.Single(
                Function(t) t.Key = department.TypeKey)
            Dim types = FindClinicTypesByName(connection, transaction,
                templateType.Name)
            ' The type account id is 0 when the type does not exist yet or has no account. The
            ' clinic account's position then cannot be checked, and only its predicted level
            ' (group level plus two, that is 4) is validated.
            Dim typeAccountId = If(types.Rows.Count = 1,
                Number(types.Rows(0)("TreeID")), 0L)
            ' An existing clinic account must already hang under its type account;
            ' EnsureDepartment throws on the same condition inside the transaction.
            If clinicDetails.Rows.Count = 1 AndAlso Number(clinicDetails.Rows(0)("TreeID")) > 0 Then
                Dim clinicAccount = RequireAccount(connection, transaction,
                    Number(clinicDetails.Rows(0)("TreeID")))
                If typeAccountId > 0 AndAlso
                   Number(clinicAccount("TreeParentID")) <> typeAccountId Then
                    Throw New InvalidOperationException(
                        "حساب القسم ليس تحت حساب نوعه الصحيح: " & department.Name)
                End If
            ElseIf typeAccountId > 0 Then
                ' When the clinic exists without an account, EnsureDepartment names the new
                ' account after the clinic's stored name, so that name is the one validated.
                Dim clinicName = If(clinicDetails.Rows.Count = 1,
                    Convert.ToString(clinicDetails.Rows(0)("EiadaName")),
                    department.Name)
                ValidateNewAccount(connection, transaction, typeAccountId, clinicName)
            Else
                RequireAccountLevel(hospitalGroupLevel + 2)
            End If
            ' Catalog conflict check. An unmapped template item whose creation name already exists
            ' among the clinic's live items would be a duplicate, so validation stops instead of
            ' adding or replacing it. Unmapped items without a conflict are counted for the
            ' item-code dry run.
            If includeCatalog Then
                Dim existingItemNames As New HashSet(Of String)(
                    StringComparer.OrdinalIgnoreCase)
                If clinicDetails.Rows.Count = 1 Then
                    Dim clinicServiceId = Number(clinicDetails.Rows(0)("EiadaNo"))
                    Dim clinicServices = Query(connection, transaction,
                        "SELECT ItemName FROM dbo.TblItem WHERE EiadaNo=@id " &
                        "AND ISNULL(Del,0)<>1", P("@id", clinicServiceId))
                    existingItemNames.UnionWith(
                        clinicServices.AsEnumerable().Select(
                            Function(r) NormalizeName(Convert.ToString(
                                r("ItemName")))))
                End If
                ' CatalogItemName gives the name EnsureCatalogItems will create (the English name
                ' for lab items). Both sides are normalized and compared ignoring case.
                For Each item In TemplateData.Value.Items.Where(
                    Function(i) i.DepartmentKey = department.Key)
                    If ReadMap(connection, transaction,
                               "Item", item.Key, TemplateKey) <= 0 AndAlso
                       existingItemNames.Contains(NormalizeName(
                           CatalogItemName(item.Kind, item.EnglishName, item.Name))) Then
                        Throw New InvalidOperationException(
                            "توجد خدمة بنفس الاسم دون ربط بالقالب، " &
                            "ولن يتم استبدالها: " &
                            department.Name & " / " & item.Name)
                    ElseIf ReadMap(connection, transaction,
                                   "Item", item.Key, TemplateKey) <= 0 Then
                        pendingServiceCount += 1
                    End If
                Next
            End If
        Next
        ' The item-code dry run receives only this pack's pending count; ValidateSupplementSetup
        ' runs its own count and dry run for the supplemental pack.
        If includeCatalog Then ValidateCatalogSetup(connection, transaction, pendingServiceCount)
    End Sub
    ''' <summary>
    ''' Supplemental counterpart of ValidateSetup. It runs the same group, type, clinic-account and
    ''' item-conflict checks against the supplemental template and its map key, and always includes
    ''' the catalog.
    ''' </summary>
    Private Shared Sub ValidateSupplementSetup(ByVal connection As SqlConnection,
                                               ByVal transaction As SqlTransaction)
        Dim settings = TreeSettings(connection, transaction)
        CurrentCurrency(connection, transaction)
        Dim hospitalGroupLevel As Long
        Dim hospitalGroupId = ValidateHospitalGroup(
            connection, transaction, settings, hospitalGroupLevel)
        Dim template = SupplementalTemplateData.Value
        For Each departmentType In template.DepartmentTypes
            Dim types = FindClinicTypesByName(connection, transaction, departmentType.Name)
            If types.Rows.Count = 1 AndAlso Number(types.Rows(0)("TreeID")) > 0 Then
                Dim typeAccount = RequireAccount(connection, transaction, Number(types.Rows(0)("TreeID")))
                If hospitalGroupId > 0 AndAlso
                   Number(typeAccount("TreeParentID")) <> hospitalGroupId Then
                    Throw New InvalidOperationException(
                        "حساب نوع القسم ليس تحت حساب الأقسام والعيادات: " &
                        departmentType.Name)
                End If
            ElseIf hospitalGroupId > 0 Then
                ValidateNewAccount(connection, transaction, hospitalGroupId, departmentType.Name)
            Else
                RequireAccountLevel(hospitalGroupLevel + 1)
            End If
        Next
        Dim pendingServiceCount As Integer = 0
        For Each department In template.Departments
            Dim clinicId = ReadMap(connection, transaction, "Department",
                department.Key, SupplementalTemplateKey)
            Dim details As DataTable
            If clinicId > 0 Then
                details = Query(connection, transaction,
                    "SELECT EiadaNo,EiadaName,TreeID,Del FROM dbo.TblEiada WHERE EiadaNo=@id",
                    P("@id", clinicId))
                If details.Rows.Count = 0 Then Continue For
                If Number(details.Rows(0)("Del")) = 1 Then Continue For
            Else
                details = FindClinicsByName(connection, transaction, department.Name)
            End If
            Dim templateType = template.DepartmentTypes.Single(Function(t) t.Key = department.TypeKey)
            Dim types = FindClinicTypesByName(connection, transaction, templateType.Name)
            Dim typeAccountId = If(types.Rows.Count = 1, Number(types.Rows(0)("TreeID")), 0L)
            If details.Rows.Count = 1 AndAlso Number(details.Rows(0)("TreeID")) > 0 Then
                Dim clinicAccount = RequireAccount(connection, transaction, Number(details.Rows(0)("TreeID")))
                If typeAccountId > 0 AndAlso Number(clinicAccount("TreeParentID")) <> typeAccountId Then
                    Throw New InvalidOperationException(
                        "حساب القسم ليس تحت حساب نوعه الصحيح: " & department.Name)
                End If
            ElseIf typeAccountId > 0 Then
                Dim clinicName = If(details.Rows.Count = 1,
                    Convert.ToString(details.Rows(0)("EiadaName")), department.Name)
                ValidateNewAccount(connection, transaction, typeAccountId, clinicName)
            Else
                RequireAccountLevel(hospitalGroupLevel + 2)
            End If
            Dim existingItemNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            If details.Rows.Count = 1 Then
                Dim clinicServiceId = Number(details.Rows(0)("EiadaNo"))
                Dim clinicServices = Query(connection, transaction,
                    "SELECT ItemName FROM dbo.TblItem WHERE EiadaNo=@id AND ISNULL(Del,0)<>1",
                    P("@id", clinicServiceId))
                existingItemNames.UnionWith(clinicServices.AsEnumerable().Select(
                    Function(r) NormalizeName(Convert.ToString(r("ItemName")))))
            End If
            For Each item In template.Items.Where(Function(i) i.DepartmentKey = department.Key)
                ' Mapped items already exist, so they are skipped before the name-conflict check
                ' and are not counted.
                If ReadMap(connection, transaction, "Item", item.Key, SupplementalTemplateKey) > 0 Then Continue For
                If existingItemNames.Contains(NormalizeName(CatalogItemName(item.Kind, item.EnglishName, item.Name))) Then
                    Throw New InvalidOperationException(
                        "توجد خدمة إضافية بنفس الاسم دون ربط بالقالب، ولن يتم استبدالها: " &
                        department.Name & " / " & item.Name)
                End If
                pendingServiceCount += 1
            Next
        Next
        ValidateCatalogSetup(connection, transaction, pendingServiceCount)
    End Sub
    ''' <summary>
    ''' Fills in the fixed accounts plus the group and TreeID_HospitalDoctorNisba accounts, and
    ''' writes each new id back to the single TblTreeStatic row so later runs find them configured.
    ''' Returns the group account id that department-type accounts go under.
    ''' </summary>
    Private Shared Function EnsureHospitalAccounts(ByVal connection As SqlConnection,
                                                   ByVal transaction As SqlTransaction,
                                                   ByVal userId As Long,
                                                   ByVal currencyId As Long,
                                                   ByVal result As HospitalBootstrapResult) As Long
        Dim settings = TreeSettings(connection, transaction)
        Dim ids As New Dictionary(Of String, Long)(StringComparer.Ordinal)
        For Each account In AccountDefinitions()
            Dim id = Number(settings(account(0)))
            ' Only unconfigured settings (0) are created. A configured id is kept as it is,
            ' because ValidateSetup has already walked it to the root.
            If id = 0 Then
                id = EnsureAccount(connection, transaction,
                    ResolvePath(connection, transaction, account.Skip(2)),
                    account(1), currencyId, userId, result)
                ' The column name is concatenated into the SQL because column names cannot be
                ' parameters. It comes from AccountDefinitions, not from caller input.
                Execute(connection, transaction,
                    "UPDATE dbo.TblTreeStatic SET [" & account(0) & "]=@id " &
                    "WHERE IDNumber=@row", P("@id", id), P("@row", Number(settings("IDNumber"))))
            End If
            ids.Add(account(0), id)
        Next
        ' The revenue branch must exist before the group account, because a newly created group is
        ' placed directly under it.
        Dim revenueBranchId = EnsureHospitalRevenueBranch(
            connection, transaction, currencyId, userId, result)
        Dim hospitalGroupId = Number(settings("TreeID_HospitalEiada"))
        If hospitalGroupId = 0 Then
            hospitalGroupId = EnsureAccount(connection, transaction,
                revenueBranchId, "الأقسام والعيادات", currencyId, userId, result)
            Execute(connection, transaction, "UPDATE dbo.TblTreeStatic SET TreeID_HospitalEiada=@id WHERE IDNumber=@row",
                P("@id", hospitalGroupId), P("@row", Number(settings("IDNumber"))))
        ElseIf Number(RequireAccount(connection, transaction,
                hospitalGroupId)("TreeParentID")) <> revenueBranchId Then
            ' RequireAccount in the condition above has already walked the configured group to the
            ' root. Moving it is allowed only when CanRelocateAccount finds no live entries, no
            ' live children and no other TreeID_ setting pointing at it.
            If Not CanRelocateAccount(connection, transaction,
                    hospitalGroupId, settings, "TreeID_HospitalEiada") Then
                Throw New InvalidOperationException(
                    "حساب الأقسام والعيادات المحدد ليس تحت 44 العيادات ولا يمكن " &
                    "نقله تلقائياً لأنه مستخدم.")
            End If
            ' An unused group account outside the 44 branch is moved under it.
            RelocateAccount(connection, transaction,
                hospitalGroupId, revenueBranchId, userId)
        End If
        ' The TreeID_HospitalDoctorNisba account is created under the group, so this step runs
        ' only after the group id is known.
        If Number(settings("TreeID_HospitalDoctorNisba")) = 0 Then
            Dim id = EnsureAccount(connection, transaction,
                hospitalGroupId, "نسب الأطباء", currencyId, userId, result)
            Execute(connection, transaction, "UPDATE dbo.TblTreeStatic SET TreeID_HospitalDoctorNisba=@id WHERE IDNumber=@row",
                P("@id", id), P("@row", Number(settings("IDNumber"))))
        End If
        Return hospitalGroupId
    End Function

    ''' <summary>
    ''' Locates the revenue root: exactly one visible, undeleted account numbered 4, at level 0,
    ''' with no parent, whose normalized name matches the expected revenue name. Anything else stops
    ''' the setup.
    ''' </summary>
    Private Shared Function RevenueRoot(ByVal connection As SqlConnection,
                                        ByVal transaction As SqlTransaction) As DataRow
        Dim roots = Query(connection, transaction,
            "SELECT TreeID,TreeParentID,TreeNum,TreeName,TreeType,TreeLevel " &
            "FROM dbo.TblTree WHERE TreeNum=N'4' AND ISNULL(Del,0)<>1 AND ISNULL(HideTree,0)<>1")
        If roots.Rows.Count <> 1 Then
            Throw New InvalidOperationException(
                "يجب وجود حساب إيرادات رئيسي واحد برقم 4 قبل تجهيز المستشفى.")
        End If
        Dim root = RequireAccount(connection, transaction, Number(roots.Rows(0)("TreeID")))
        If Number(root("TreeParentID")) <> 0 OrElse Number(root("TreeLevel")) <> 0 OrElse
           Not String.Equals(NormalizeName(Convert.ToString(root("TreeName"))),
               NormalizeName("الإيرادات"), StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidOperationException(
                "الحساب رقم 4 ليس جذر الإيرادات الصحيح في دليل الحسابات.")
        End If
        Return root
    End Function

    ''' <summary>
    ''' Returns the visible account numbered HospitalRevenueBranchNumber, or Nothing when none
    ''' exists; several such accounts throw. Callers validate its parent, level and name themselves.
    ''' </summary>
    Private Shared Function HospitalRevenueBranch(ByVal connection As SqlConnection,
                                                  ByVal transaction As SqlTransaction) As DataRow
        Dim branches = Query(connection, transaction,
            "SELECT TreeID,TreeParentID,TreeNum,TreeName,TreeType,TreeLevel FROM dbo.TblTree " &
            "WHERE TreeNum=@number AND ISNULL(Del,0)<>1 AND ISNULL(HideTree,0)<>1",
            P("@number", HospitalRevenueBranchNumber))
        If branches.Rows.Count > 1 Then
            Throw New InvalidOperationException("رقم الحساب 44 مكرر في دليل الحسابات.")
        End If
        Return If(branches.Rows.Count = 0, Nothing, branches.Rows(0))
    End Function

    ''' <summary>
    ''' Validates and locates the group account without writing. A configured group must walk to the
    ''' root and, if the revenue branch exists and the group sits elsewhere, it must be relocatable.
    ''' Without a configured group, an account with the group name under the branch is returned;
    ''' otherwise a new one is checked there. A return of 0 means the group does not exist yet.
    ''' </summary>
    Private Shared Function ValidateHospitalGroup(ByVal connection As SqlConnection,
                                                  ByVal transaction As SqlTransaction,
                                                  ByVal settings As DataRow,
                                                  ByRef groupLevel As Long) As Long
        Dim rootRow = RevenueRoot(connection, transaction)
        Dim revenueBranch = HospitalRevenueBranch(connection, transaction)
        Dim revenueBranchId As Long = 0
        If revenueBranch Is Nothing Then
            ' With no branch yet, Apply will create one under the root, which requires the root to
            ' have no direct entries.
            RequireNoDirectMovement(connection, transaction, Number(rootRow("TreeID")))
        Else
            revenueBranchId = Number(revenueBranch("TreeID"))
            If Number(revenueBranch("TreeParentID")) <> Number(rootRow("TreeID")) OrElse
               Number(revenueBranch("TreeLevel")) <> 1 OrElse
               Not String.Equals(NormalizeName(Convert.ToString(revenueBranch("TreeName"))),
                   NormalizeName(HospitalRevenueBranchName), StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidOperationException("الحساب 44 موجود لكنه ليس فرع العيادات الصحيح تحت الإيرادات.")
            End If
            RequireAccount(connection, transaction, revenueBranchId)
        End If
        ' The level is fixed at 2. The group always ends up under the branch at level 1, which
        ' sits under the level-0 root.
        groupLevel = 2

        Dim groupId = Number(settings("TreeID_HospitalEiada"))
        If groupId > 0 Then
            Dim groupAccount = RequireAccount(connection, transaction, groupId)
            If revenueBranchId > 0 AndAlso
               Number(groupAccount("TreeParentID")) <> revenueBranchId AndAlso
               Not CanRelocateAccount(connection, transaction,
                   groupId, settings, "TreeID_HospitalEiada") Then
                Throw New InvalidOperationException(
                    "حساب الأقسام والعيادات المحدد ليس تحت 44 العيادات ولا يمكن " &
                    "نقله تلقائياً لأنه مستخدم.")
            End If
            Return groupId
        End If
        If revenueBranchId > 0 Then
            Dim exactGroupId = ExactAccount(connection, transaction,
                revenueBranchId, "الأقسام والعيادات")
            If exactGroupId > 0 Then Return exactGroupId
            ValidateNewAccount(connection, transaction, revenueBranchId, "الأقسام والعيادات")
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Returns the existing branch after checking its parent, level and name, or creates it.
    ''' Creation requires a root without direct entries and no differently numbered account already
    ''' using the branch name. The new account is at level 1, numbered 44, dotted 4-4, and typed
    ''' like the root.
    ''' </summary>
    Private Shared Function EnsureHospitalRevenueBranch(ByVal connection As SqlConnection,
                                                        ByVal transaction As SqlTransaction,
                                                        ByVal currencyId As Long,
                                                        ByVal userId As Long,
                                                        ByVal result As HospitalBootstrapResult) As Long
        Dim rootRow = RevenueRoot(connection, transaction)
        Dim revenueBranch = HospitalRevenueBranch(connection, transaction)
        If revenueBranch IsNot Nothing Then
            If Number(revenueBranch("TreeParentID")) <> Number(rootRow("TreeID")) OrElse
               Number(revenueBranch("TreeLevel")) <> 1 OrElse
               Not String.Equals(NormalizeName(Convert.ToString(revenueBranch("TreeName"))),
                   NormalizeName(HospitalRevenueBranchName), StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidOperationException("الحساب 44 موجود لكنه ليس فرع العيادات الصحيح تحت الإيرادات.")
            End If
            Return Number(revenueBranch("TreeID"))
        End If

        ' Adding the branch turns the root into a parent, so the root must carry no direct TblQaid
        ' rows.
        RequireNoDirectMovement(connection, transaction, Number(rootRow("TreeID")))
        ' A same-named account under the root with another number would be a second branch for the
        ' same purpose, so setup stops here.
        If ExactAccount(connection, transaction,
                Number(rootRow("TreeID")), HospitalRevenueBranchName) > 0 Then
            Throw New InvalidOperationException(
                "يوجد حساب باسم العيادات تحت الإيرادات برقم غير 44؛ راجع الدليل قبل التجهيز.")
        End If
        Dim branchId = Number(Scalar(connection, transaction,
            "DECLARE @created TABLE(ID bigint); " &
            "INSERT dbo.TblTree(TreeParentID,TreeNum,TreeNumDoted,TreeName,TreeType,TreeLevel," &
            "TreeMelsavel,MelsavelFirstMa,MelsavelFirstDa,TreeCurrID,TreeCostID,HideTree,IsMa,IsDa," &
            "SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.TreeID INTO @created " &
            "VALUES(@parent,@num,N'4-4',@name,@type,1,0,0,0,@currency,0,0,1,1,@user," &
            "CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0); SELECT ID FROM @created;",
            P("@parent", Number(rootRow("TreeID"))), P("@num", HospitalRevenueBranchNumber),
            P("@name", HospitalRevenueBranchName),
            P("@type", Convert.ToString(rootRow("TreeType"))), P("@currency", currencyId),
            P("@user", userId)))
        result.CreatedAccounts += 1
        Return branchId
    End Function

    ''' <summary>
    ''' Decides whether an account may be moved to a new parent. It must have no live TblQaid rows,
    ''' no live children, and no TreeID_ setting other than allowedSetting pointing at it. An empty
    ''' allowedSetting, as SaveClinic passes, forbids any settings reference.
    ''' </summary>
    Private Shared Function CanRelocateAccount(ByVal connection As SqlConnection,
                                               ByVal transaction As SqlTransaction,
                                               ByVal accountId As Long,
                                               ByVal settings As DataRow,
                                               ByVal allowedSetting As String) As Boolean
        If Scalar(connection, transaction,
            "SELECT TOP(1) 1 FROM dbo.TblQaid WHERE TreeID=@id AND ISNULL(Del,0)<>1",
            P("@id", accountId)) IsNot Nothing Then Return False
        If Scalar(connection, transaction,
            "SELECT TOP(1) 1 FROM dbo.TblTree WHERE TreeParentID=@id AND ISNULL(Del,0)<>1",
            P("@id", accountId)) IsNot Nothing Then Return False
        For Each column As DataColumn In settings.Table.Columns
            If column.ColumnName.StartsWith("TreeID_", StringComparison.OrdinalIgnoreCase) AndAlso
               Not column.ColumnName.Equals(allowedSetting, StringComparison.OrdinalIgnoreCase) AndAlso
               Number(settings(column)) = accountId Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Computes the next child number under a parent: take the longest, then highest, existing
    ''' child number, strip the parent prefix, increment it and re-pad it. Example: parent 44 with
    ''' last child 4409 gives suffix 10, number 4410 and dotted 44-10. With no children the result
    ''' is 441 and 44-1. Sorting by length first ranks 4410 above 449, and UPDLOCK with HOLDLOCK
    ''' keeps that range locked.
    ''' </summary>
    Private Shared Sub NextAccountNumber(ByVal connection As SqlConnection,
                                         ByVal transaction As SqlTransaction,
                                         ByVal parent As DataRow,
                                         ByRef numberText As String,
                                         ByRef dottedText As String)
        Dim parentId = Number(parent("TreeID"))
        Dim parentNumber = Convert.ToString(parent("TreeNum"))
        Dim lastNumber = Convert.ToString(Scalar(connection, transaction,
            "SELECT TOP(1) TreeNum FROM dbo.TblTree WITH (UPDLOCK,HOLDLOCK) " &
            "WHERE TreeParentID=@id AND ISNULL(TreeNum,N'')<>N'' " &
            "ORDER BY LEN(TreeNum) DESC,TreeNum DESC", P("@id", parentId)))
        Dim suffix = "1"
        If lastNumber <> "" Then
            ' A child number that does not start with the parent's number means the existing
            ' numbering follows another scheme, so no number is generated.
            If Not lastNumber.StartsWith(parentNumber, StringComparison.Ordinal) Then
                Throw New InvalidOperationException(
                    "ترقيم الحسابات تحت الأصل غير متوافق.")
            End If
            Dim existing = lastNumber.Substring(parentNumber.Length)
            Dim value As Long
            ' NumberStyles.None accepts digits only, so signs, spaces or letters in the suffix
            ' stop generation. Long.MaxValue is rejected so the increment cannot overflow.
            If Not Long.TryParse(existing, NumberStyles.None,
                CultureInfo.InvariantCulture, value) OrElse value = Long.MaxValue Then
                Throw New InvalidOperationException("تعذر توليد رقم الحساب.")
            End If
            suffix = (value + 1).ToString(CultureInfo.InvariantCulture).PadLeft(existing.Length, "0"c)
        End If
        numberText = parentNumber & suffix
        dottedText = parentNumber & "-" & suffix
    End Sub

    ''' <summary>
    ''' Moves an account under newParentId and renumbers it with the next child number. It copies
    ''' the parent's type and sets the level to the parent's level plus one. Only this one row is
    ''' updated, which is why callers first confirm through CanRelocateAccount that it has no
    ''' children.
    ''' </summary>
    Private Shared Sub RelocateAccount(ByVal connection As SqlConnection,
                                       ByVal transaction As SqlTransaction,
                                       ByVal accountId As Long,
                                       ByVal newParentId As Long,
                                       ByVal userId As Long)
        Dim newParent = RequireAccount(connection, transaction, newParentId)
        Dim numberText As String = Nothing
        Dim dottedText As String = Nothing
        NextAccountNumber(connection, transaction, newParent,
            numberText, dottedText)
        Execute(connection, transaction,
            "UPDATE dbo.TblTree SET TreeParentID=@parent,TreeNum=@num," &
            "TreeNumDoted=@dotted,TreeType=@type,TreeLevel=@level," &
            "EditUser=@user,EditDate=CONVERT(date,SYSDATETIME())," &
            "EditTime=CONVERT(time(7),SYSDATETIME()) WHERE TreeID=@id",
            P("@parent", newParentId), P("@num", numberText),
            P("@dotted", dottedText),
            P("@type", Convert.ToString(newParent("TreeType"))),
            P("@level", Number(newParent("TreeLevel")) + 1),
            P("@user", userId), P("@id", accountId))
    End Sub

    ''' <summary>
    ''' Walks a path of account names from the root, looking up each name as a visible child of the
    ''' previous account, starting from parent 0, and returns the last id. A missing name throws
    ''' with a message asking for the accounts to be configured; nothing is created.
    ''' </summary>
    Private Shared Function ResolvePath(ByVal connection As SqlConnection,
                                        ByVal transaction As SqlTransaction,
                                        ByVal names As IEnumerable(Of String)) As Long
        Dim parentId As Long = 0
        For Each name In names
            parentId = ExactAccount(connection, transaction, parentId, name)
            If parentId = 0 Then
                Throw New InvalidOperationException(
                    "الحساب الأب غير موجود في الدليل الحالي: " &
                    name & ". حدد الحسابات في إعدادات دليل الحسابات قبل التجهيز؛ لن يتم تغيير دليلك.")
            End If
            RequireAccount(connection, transaction, parentId)
        Next
        Return parentId
    End Function

    ''' <summary>
    ''' Matches the trimmed name exactly (the column collation decides case) among visible,
    ''' undeleted children of parentId. Returns 0 when there is no match and throws when there are
    ''' several.
    ''' </summary>
    Private Shared Function ExactAccount(ByVal connection As SqlConnection,
                                         ByVal transaction As SqlTransaction,
                                         ByVal parentId As Long,
                                         ByVal name As String) As Long
        Dim dt = Query(connection, transaction,
            "SELECT TreeID FROM dbo.TblTree WHERE TreeParentID=@parent AND " &
            "LTRIM(RTRIM(TreeName))=@name AND ISNULL(Del,0)<>1 AND ISNULL(HideTree,0)<>1",
            P("@parent", parentId), P("@name", name))
        If dt.Rows.Count > 1 Then
            Throw New InvalidOperationException(
                "يوجد أكثر من حساب بنفس الاسم تحت نفس الأصل: " & name)
        End If
        Return If(dt.Rows.Count = 0, 0, Number(dt.Rows(0)("TreeID")))
    End Function

    ''' <summary>
    ''' Loads the account and climbs its parent chain to the root. Every node must be visible and
    ''' undeleted, have a level from 0 to 9, sit exactly one level below its parent, and the chain
    ''' must end at a level-0 root whose parent is 0. Revisiting an id means a cycle. The first row,
    ''' the account itself, is returned. Example: a level-2 account with its parent at 1 and the
    ''' root at 0 passes; a level-2 account whose parent is at level 0 fails.
    ''' </summary>
    Private Shared Function RequireAccount(ByVal connection As SqlConnection,
                                           ByVal transaction As SqlTransaction,
                                           ByVal id As Long) As DataRow
        Dim visited = New HashSet(Of Long)
        Dim current = id, expectedLevel As Long = -1
        Dim r As DataRow = Nothing
        Do
            ' Rejects a zero or negative starting id or parent id, and any id already seen on this
            ' walk.
            If current <= 0 OrElse Not visited.Add(current) Then
                Throw New InvalidOperationException(
                    "تسلسل آباء الحساب غير صالح أو يحتوي دورة: " & id)
            End If
            Dim dt = Query(connection, transaction,
                "SELECT TreeID,TreeParentID,TreeNum,TreeName,TreeLevel,TreeType FROM dbo.TblTree " &
                "WHERE TreeID=@id AND ISNULL(Del,0)<>1 AND ISNULL(HideTree,0)<>1", P("@id", current))
            If dt.Rows.Count <> 1 Then
                Throw New InvalidOperationException(
                    "حساب مرتبط أو أحد آبائه غير موجود أو محذوف/مخفي: " & current)
            End If
            Dim row = dt.Rows(0)
            If row.IsNull("TreeLevel") Then
                Throw New InvalidOperationException(
                    "مستوى الحساب غير محدد: " & current)
            End If
            Dim level = Number(row("TreeLevel"))
            RequireAccountLevel(level)
            If expectedLevel >= 0 AndAlso level <> expectedLevel Then
                Throw New InvalidOperationException(
                    "مستويات الحساب وآبائه غير متوافقة: " & id)
            End If
            If r Is Nothing Then r = row
            Dim parentId = Number(row("TreeParentID"))
            If parentId = 0 Then
                If level <> 0 Then
                    Throw New InvalidOperationException(
                        "الحساب غير مرتبط بجذر صحيح: " & id)
                End If
                Exit Do
            End If
            If level = 0 Then
                Throw New InvalidOperationException(
                    "الحساب الجذري مرتبط بأب غير صالح: " & current)
            End If
            expectedLevel = level - 1
            current = parentId
        Loop
        Return r
    End Function

    ''' <summary>
    ''' Only levels 0 through 9 are accepted.
    ''' </summary>
    Private Shared Sub RequireAccountLevel(ByVal level As Long)
        If level < 0 OrElse level > 9 Then
            Throw New InvalidOperationException(
                "لا يمكن تجهيز الحساب لتجاوز الحد الأقصى لمستويات دليل الحسابات (0 إلى 9).")
        End If
    End Sub

    ''' <summary>
    ''' Predicts the level of an account that Apply will find or create under parentId. An existing
    ''' child with that name returns its own level after a full chain check. Otherwise the new level
    ''' is the parent's plus one, which must be in range, and the parent must have no direct
    ''' entries.
    ''' </summary>
    Private Shared Function ValidateNewAccount(ByVal connection As SqlConnection,
                                               ByVal transaction As SqlTransaction,
                                               ByVal parentId As Long,
                                               ByVal name As String) As Long
        Dim parent = RequireAccount(connection, transaction, parentId)
        Dim existingId = ExactAccount(connection, transaction, parentId, name)
        If existingId > 0 Then
            Return Number(RequireAccount(connection, transaction, existingId)("TreeLevel"))
        End If
        Dim newLevel = Number(parent("TreeLevel")) + 1
        RequireAccountLevel(newLevel)
        RequireNoDirectMovement(connection, transaction, parentId)
        Return newLevel
    End Function

    ''' <summary>
    ''' An account that already has live rows in TblQaid cannot become a parent; a single such row
    ''' is enough to fail.
    ''' </summary>
    Private Shared Sub RequireNoDirectMovement(ByVal connection As SqlConnection,
                                               ByVal transaction As SqlTransaction,
                                               ByVal id As Long)
        If Scalar(connection, transaction,
            "SELECT TOP(1) 1 FROM dbo.TblQaid WHERE TreeID=@id AND ISNULL(Del,0)<>1",
            P("@id", id)) IsNot Nothing Then
            Throw New InvalidOperationException(
                "لا يمكن إنشاء حساب فرعي تحت حساب عليه قيود مباشرة. راجع الحساب الأب رقم " & id)
        End If
    End Sub

    ''' <summary>
    ''' Returns the live child of parentId with this name, or creates it. A per-parent application
    ''' lock and range locks on the children serialize number generation. The new number follows the
    ''' same rule as NextAccountNumber. The account copies the parent's type, gets level parent plus
    ''' one and the given currency, and increments CreatedAccounts.
    ''' </summary>
    Private Shared Function EnsureAccount(ByVal connection As SqlConnection,
                                          ByVal transaction As SqlTransaction,
                                          ByVal parentId As Long,
                                          ByVal name As String,
                                          ByVal currencyId As Long,
                                          ByVal userId As Long,
                                          ByVal result As HospitalBootstrapResult) As Long
        AcquireLock(connection, transaction, "Sila:HospitalAccount:" & parentId.ToString(CultureInfo.InvariantCulture))
        Dim existingId = ExactAccount(connection, transaction, parentId, name)
        If existingId > 0 Then
            RequireAccount(connection, transaction, existingId)
            Return existingId
        End If
        Dim parent = RequireAccount(connection, transaction, parentId)
        RequireAccountLevel(Number(parent("TreeLevel")) + 1)
        RequireNoDirectMovement(connection, transaction, parentId)
        Dim parentNumber = Convert.ToString(parent("TreeNum"))
        Dim lastNumber = Convert.ToString(Scalar(connection, transaction,
            "SELECT TOP(1) TreeNum FROM dbo.TblTree WITH (UPDLOCK,HOLDLOCK) " &
            "WHERE TreeParentID=@id AND ISNULL(TreeNum,N'')<>N'' " &
            "ORDER BY LEN(TreeNum) DESC,TreeNum DESC", P("@id", parentId)))
        Dim suffix = "1"
        If lastNumber <> "" Then
            If Not lastNumber.StartsWith(parentNumber, StringComparison.Ordinal) Then
                Throw New InvalidOperationException(
                    "ترقيم الحسابات تحت الأصل غير متوافق: " & name)
            End If
            Dim existing = lastNumber.Substring(parentNumber.Length)
            Dim value As Long
            If Not Long.TryParse(existing, NumberStyles.None,
                CultureInfo.InvariantCulture, value) OrElse value = Long.MaxValue Then
                Throw New InvalidOperationException("تعذر توليد رقم الحساب: " & name)
            End If
            suffix = (value + 1).ToString(CultureInfo.InvariantCulture).PadLeft(existing.Length, "0"c)
        End If
        Dim accountNumber = parentNumber & suffix
        ' This count has no Del or HideTree filter, so a number held by a deleted or hidden
        ' account also blocks creation.
        If Number(Scalar(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeNum=@num", P("@num", accountNumber))) <> 0 Then
            Throw New InvalidOperationException("رقم الحساب المقترح مستخدم في الدليل: " & accountNumber)
        End If
        Dim id = Number(Scalar(connection, transaction,
            "DECLARE @created TABLE(ID bigint); " &
            "INSERT dbo.TblTree(TreeParentID,TreeNum,TreeNumDoted,TreeName,TreeType,TreeLevel," &
            "TreeMelsavel,MelsavelFirstMa,MelsavelFirstDa,TreeCurrID,TreeCostID,HideTree,IsMa,IsDa," &
            "SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.TreeID INTO @created " &
            "VALUES(@parent,@num,@dotted,@name,@type,@level,0,0,0,@currency,0,0,1,1,@user," &
            "CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0); SELECT ID FROM @created;",
            P("@parent", parentId), P("@num", accountNumber),
            P("@dotted", parentNumber & "-" & suffix),
            P("@name", name), P("@type", Convert.ToString(parent("TreeType"))),
            P("@level", Number(parent("TreeLevel")) + 1),
            P("@currency", currencyId), P("@user", userId)))
        result.CreatedAccounts += 1
        Return id
    End Function
    ''' <summary>
    ''' Single normalization point for clinic, type, item and account names, so every lookup and
    ''' conflict check compares names the same way.
    ''' </summary>
    Private Shared Function NormalizeName(ByVal value As String) As String
        Return SilaItemMasterCore.NormalizeLegacyDisplayName(value)
    End Function

    ''' <summary>
    ''' Returns the name an item is created under: lab items use their English name with
    ''' whitespace collapsed, and all other items use their template name.
    ''' </summary>
    Private Shared Function CatalogItemName(ByVal kind As String,
                                            ByVal englishName As String,
                                            ByVal name As String) As String
        ' If a lab item's English name is blank after trimming, the template name is used.
        ' EnsureCatalogItems throws for that case, so the fallback only affects conflict checks.
        Dim labName = If(String.Equals(kind, "Lab", StringComparison.OrdinalIgnoreCase),
            Regex.Replace(If(englishName, "").Trim(), "\s+", " "), String.Empty)
        Return If(labName.Length > 0, labName, name)
    End Function

    ''' <summary>
    ''' Loads all live clinics, leaving out excludedId, and filters them in memory by normalized
    ''' name, ignoring case. Returns zero or one row; several matches throw, so an ambiguous name
    ''' stops the work instead of binding to an arbitrary clinic.
    ''' </summary>
    Private Shared Function FindClinicsByName(ByVal connection As SqlConnection,
                                              ByVal transaction As SqlTransaction,
                                              ByVal name As String,
                                              Optional ByVal excludedId As Long = 0) As DataTable
        Dim rows = Query(connection, transaction,
            "SELECT EiadaNo,EiadaName,TreeID,EiadaTypeNo,Del FROM dbo.TblEiada " &
            "WHERE EiadaNo<>@id AND ISNULL(Del,0)<>1", P("@id", excludedId))
        Dim matches = rows.Clone()
        For Each rowValue In rows.Rows
            Dim row = DirectCast(rowValue, DataRow)
            If String.Equals(NormalizeName(Convert.ToString(row("EiadaName"))),
                             NormalizeName(name), StringComparison.OrdinalIgnoreCase) Then
                matches.ImportRow(row)
            End If
        Next
        If matches.Rows.Count > 1 Then
            Throw New InvalidOperationException("اسم العيادة مكرر ويحتاج مراجعة: " & name)
        End If
        Return matches
    End Function

    ''' <summary>
    ''' Same in-memory normalized match for live department types. The result carries EiadaTypeNo,
    ''' the name and TreeID.
    ''' </summary>
    Private Shared Function FindClinicTypesByName(ByVal connection As SqlConnection,
                                                 ByVal transaction As SqlTransaction,
                                                 ByVal name As String) As DataTable
        Dim rows = Query(connection, transaction,
            "SELECT EiadaTypeNo,EiadaTypeName,TreeID FROM dbo.TblEiadaType WHERE ISNULL(Del,0)<>1")
        Dim matches = rows.Clone()
        For Each rowValue In rows.Rows
            Dim row = DirectCast(rowValue, DataRow)
            If String.Equals(NormalizeName(Convert.ToString(row("EiadaTypeName"))),
                             NormalizeName(name), StringComparison.OrdinalIgnoreCase) Then
                matches.ImportRow(row)
            End If
        Next
        If matches.Rows.Count > 1 Then
            Throw New InvalidOperationException("نوع القسم مكرر: " & name)
        End If
        Return matches
    End Function

    ''' <summary>
    ''' Returns a department type and its account for a name, creating whatever is missing. A
    ''' positive typeId must exist and still carry the same normalized name; 0 means look the type
    ''' up by name. A type that has an account must have it directly under groupAccountId. Otherwise
    ''' an account named after the normalized type name is ensured under the group, then written
    ''' onto the existing type or onto a newly inserted type row.
    ''' </summary>
    Private Shared Function ResolveClinicTypeAccount(ByVal connection As SqlConnection,
                                                     ByVal transaction As SqlTransaction,
                                                     ByVal typeId As Long,
                                                     ByVal name As String,
                                                     ByVal groupAccountId As Long,
                                                     ByVal currencyId As Long,
                                                     ByVal userId As Long,
                                                     ByVal result As HospitalBootstrapResult) _
            As DepartmentTypeBinding

        If typeId < 0 Then Throw New InvalidOperationException(
            "رقم نوع القسم غير صالح.")
        Dim matchingTypes As DataTable
        If typeId > 0 Then
            matchingTypes = Query(connection, transaction,
                "SELECT EiadaTypeNo,EiadaTypeName,TreeID FROM dbo.TblEiadaType " &
                "WHERE EiadaTypeNo=@id AND ISNULL(Del,0)<>1", P("@id", typeId))
            If matchingTypes.Rows.Count <> 1 Then
                Throw New InvalidOperationException(
                    "نوع القسم المحدد غير موجود أو محذوف. أعد تحميل البيانات.")
            End If
            If Not String.Equals(NormalizeName(
                       Convert.ToString(matchingTypes.Rows(0)("EiadaTypeName"))),
                   NormalizeName(name), StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidOperationException(
                    "تغير اسم نوع القسم المحدد. أعد تحميل البيانات.")
            End If
        Else
            matchingTypes = FindClinicTypesByName(connection, transaction,
                NormalizeName(name))
        End If
        If matchingTypes.Rows.Count > 1 Then Throw New InvalidOperationException(
            "نوع القسم مكرر: " & name)
        If matchingTypes.Rows.Count = 1 AndAlso
           Number(matchingTypes.Rows(0)("TreeID")) > 0 Then
            Dim accountId = Number(matchingTypes.Rows(0)("TreeID"))
            If Number(RequireAccount(connection, transaction,
                    accountId)("TreeParentID")) <> groupAccountId Then
                Throw New InvalidOperationException(
                    "حساب نوع القسم ليس تحت حساب الأقسام والعيادات: " & name)
            End If
            Return New DepartmentTypeBinding With {
                .TypeID = Number(matchingTypes.Rows(0)("EiadaTypeNo")),
                .AccountID = accountId}
        End If

        ' Reaching this line means the type is missing or has no account. EnsureAccount reuses an
        ' existing account with the same name under the group if there is one.
        Dim accountIdForType = EnsureAccount(connection, transaction,
            groupAccountId, NormalizeName(name), currencyId, userId, result)
        If matchingTypes.Rows.Count = 1 Then
            typeId = Number(matchingTypes.Rows(0)("EiadaTypeNo"))
            Execute(connection, transaction,
                "UPDATE dbo.TblEiadaType SET TreeID=@tree,EditUser=@user," &
                "EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME()) " &
                "WHERE EiadaTypeNo=@id",
                P("@tree", accountIdForType), P("@user", userId), P("@id", typeId))
        Else
            ' The new type takes the normalized name, the same name its account was created with.
            typeId = Number(Scalar(connection, transaction,
                "INSERT dbo.TblEiadaType(EiadaTypeName,TreeID,SaveUser,SaveDate,SaveTime,Del) " &
                "OUTPUT INSERTED.EiadaTypeNo " &
                "VALUES(@name,@tree,@user,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0)",
                P("@name", NormalizeName(name)), P("@tree", accountIdForType),
                P("@user", userId)))
        End If
        Return New DepartmentTypeBinding With {
            .TypeID = typeId,
            .AccountID = accountIdForType}
    End Function

    ''' <summary>
    ''' Checks that the template entry has a key and a name, then resolves by name with typeId 0, so
    ''' template types match existing types regardless of their numbers.
    ''' </summary>
    Private Shared Function EnsureDepartmentType(ByVal connection As SqlConnection,
                                                 ByVal transaction As SqlTransaction,
                                                 ByVal departmentType As HospitalTemplateDepartmentType,
                                                 ByVal groupAccountId As Long,
                                                 ByVal currencyId As Long,
                                                 ByVal userId As Long,
                                                 ByVal result As HospitalBootstrapResult) _
            As DepartmentTypeBinding
        If departmentType Is Nothing OrElse
           String.IsNullOrWhiteSpace(departmentType.Key) OrElse
           String.IsNullOrWhiteSpace(departmentType.Name) Then
            Throw New InvalidOperationException(
                "تعريف نوع القسم غير مكتمل في قالب المستشفى.")
        End If
        Return ResolveClinicTypeAccount(connection, transaction, 0,
            departmentType.Name, groupAccountId, currencyId, userId, result)
    End Function

    ''' <summary>
    ''' Finds or creates one department and returns its EiadaNo, or 0 for a mapped clinic that is
    ''' missing or soft-deleted, so a clinic the user removed is not recreated. An unmapped
    ''' department is matched by normalized name. A match must already use typeId; it gets an
    ''' account under parentId if it has none, or its existing account must already sit there. A new
    ''' clinic is inserted with zeroed fields and the default store.
    ''' </summary>
    Private Shared Function EnsureDepartment(ByVal connection As SqlConnection,
                                             ByVal transaction As SqlTransaction,
                                             ByVal department As HospitalTemplateDepartment,
                                             ByVal typeId As Long,
                                             ByVal parentId As Long,
                                             ByVal storeId As Long,
                                             ByVal currencyId As Long,
                                             ByVal userId As Long,
                                             ByVal result As HospitalBootstrapResult,
                                             Optional ByVal sourceTemplateKey As String = "Hospital2026") _
            As Long
        Dim mappedId = ReadMap(connection, transaction, "Department", department.Key, sourceTemplateKey)
        Dim matches = If(mappedId > 0,
            Query(connection, transaction,
                "SELECT EiadaNo,EiadaName,TreeID,EiadaTypeNo,Del FROM dbo.TblEiada WHERE EiadaNo=@id",
                P("@id", mappedId)),
            FindClinicsByName(connection, transaction, department.Name))
        If mappedId > 0 AndAlso (matches.Rows.Count = 0 OrElse
            Number(matches.Rows(0)("Del")) = 1) Then Return 0
        Dim clinicId As Long
        If matches.Rows.Count > 0 Then
            clinicId = Number(matches.Rows(0)("EiadaNo"))
            If Number(matches.Rows(0)("EiadaTypeNo")) <> typeId Then
                Throw New InvalidOperationException(
                    "القسم موجود لكنه مرتبط بنوع قسم مختلف: " & department.Name)
            End If
            If Number(matches.Rows(0)("TreeID")) = 0 Then
                ' The account is named after the clinic's stored name, not the template name,
                ' because the name match ignored differences that NormalizeName removes.
                Dim accountIdForClinic = EnsureAccount(connection, transaction,
                    parentId, Convert.ToString(matches.Rows(0)("EiadaName")),
                    currencyId, userId, result)
                Execute(connection, transaction,
                    "UPDATE dbo.TblEiada SET TreeID=@tree,EditUser=@user," &
                    "EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME()) " &
                    "WHERE EiadaNo=@id",
                    P("@tree", accountIdForClinic), P("@user", userId),
                    P("@id", clinicId))
            Else
                Dim clinicAccount = RequireAccount(connection, transaction,
                    Number(matches.Rows(0)("TreeID")))
                If Number(clinicAccount("TreeParentID")) <> parentId Then
                    Throw New InvalidOperationException(
                        "حساب القسم ليس تحت حساب نوعه الصحيح: " & department.Name)
                End If
            End If
        Else
            Dim accountIdForClinic = EnsureAccount(connection, transaction,
                parentId, department.Name, currencyId, userId, result)
            clinicId = Number(Scalar(connection, transaction,
                "INSERT dbo.TblEiada(EiadaName,TreeID,EiadaTypeNo,AllDocExam,MostatmerNum," &
                "MostatmerNisba,StoreID,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.EiadaNo " &
                "VALUES(@name,@tree,@type,0,0,N'0',@store,@user,CONVERT(date,SYSDATETIME())," &
                "CONVERT(time(7),SYSDATETIME()),0)",
                P("@name", department.Name), P("@tree", accountIdForClinic),
                P("@type", typeId), P("@store", storeId), P("@user", userId)))
            result.CreatedClinics += 1
        End If
        ' Only the first resolution writes the map. Later runs find the clinic by id even if it
        ' has been renamed since.
        If mappedId = 0 Then AddMap(connection, transaction, "Department",
            department.Key, clinicId, userId, sourceTemplateKey)
        Return clinicId
    End Function

    ''' <summary>
    ''' Writes specialty module rows for a clinic once. If the clinic already has any module row,
    ''' deleted or not, nothing is added, so user changes survive reruns. Keys come from the
    ''' specialty lookup by clinic and type name; the template's ModuleKeys are used only when that
    ''' lookup yields exactly the single key GeneralMedicine. Sort order steps by ten: 10, 20, 30.
    ''' </summary>
    Private Shared Sub EnsureModules(ByVal connection As SqlConnection,
                                     ByVal transaction As SqlTransaction,
                                     ByVal clinicId As Long,
                                     ByVal typeId As Long,
                                     ByVal modules As IEnumerable(Of String),
                                     ByVal userId As Long)
        If Convert.ToInt64(Scalar(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblMedicalSpecialtyModule WHERE EiadaNo=@clinic",
            P("@clinic", clinicId))) > 0 Then Exit Sub
        Dim clinicName = Convert.ToString(Scalar(connection, transaction,
            "SELECT EiadaName FROM dbo.TblEiada WHERE EiadaNo=@clinic", P("@clinic", clinicId)))
        Dim typeName = Convert.ToString(Scalar(connection, transaction,
            "SELECT EiadaTypeName FROM dbo.TblEiadaType WHERE EiadaTypeNo=@type", P("@type", typeId)))
        Dim fields = ClinicalSpecialtyFields.GetModuleKeysForDepartment(
            clinicName, typeName)
        If fields.Length <> 1 OrElse fields(0) <> "GeneralMedicine" Then
            modules = fields
        End If
        Dim order = 0
        For Each moduleKey In modules
            order += 10
            ' The NOT EXISTS guard skips keys repeated in the list. The caption is set to the key
            ' itself.
            Execute(connection, transaction,
                "IF NOT EXISTS(SELECT 1 FROM dbo.TblMedicalSpecialtyModule " &
                "WHERE EiadaNo=@clinic AND ModuleKey=@key) " &
                "INSERT dbo.TblMedicalSpecialtyModule(EiadaTypeNo,EiadaNo,ModuleKey," &
                "ModuleCaption,IsEnabled,SortOrder,SaveUser,SaveDate,SaveTime,Del) " &
                "VALUES(@type,@clinic,@key,@key,1,@sort,@user,CONVERT(date,SYSDATETIME())," &
                "CONVERT(time(7),SYSDATETIME()),0)",
                P("@clinic", clinicId), P("@type", typeId), P("@key", moduleKey),
                P("@sort", order), P("@user", userId))
        Next
    End Sub

    ''' <summary>
    ''' Creates every unmapped item of one pack through the shared item-creation service and maps
    ''' it; items of clinics with id 0 are skipped. Exam numbers continue from each clinic's current
    ''' maximum, read once under range locks and then counted up in memory. With a stored maximum of
    ''' 12, the next three items of that clinic get 13, 14 and 15.
    ''' </summary>
    Private Shared Sub EnsureCatalogItems(ByVal connection As SqlConnection,
                                          ByVal transaction As SqlTransaction,
                                          ByVal template As HospitalBootstrapTemplate,
                                          ByVal sourceTemplateKey As String,
                                          ByVal departmentIds As IDictionary(Of String, Long),
                                          ByVal categories As IDictionary(Of String, Long),
                                          ByVal currencyId As Long,
                                          ByVal userId As Long,
                                          ByVal result As HospitalBootstrapResult,
                                          ByRef stage As String)
        ' Cache the current maximum exam number per clinic inside this transaction.
        Dim examByDepartment = New Dictionary(Of Long, Long)
        For Each item In template.Items
            ' stage is ByRef, so Apply's failure message names the source sheet, row and item
            ' being created.
            stage = item.SourceSheet & " / " &
                item.SourceRow.ToString(CultureInfo.InvariantCulture) & " / " & item.Name
            If ReadMap(connection, transaction, "Item",
                       item.Key, sourceTemplateKey) > 0 Then Continue For
            ' The indexer throws for a department key missing from the dictionary; Apply fills the
            ' dictionary with every department of the pack before calling this method.
            Dim departmentId = departmentIds(item.DepartmentKey)
            If departmentId = 0 Then Continue For
            If Not examByDepartment.ContainsKey(departmentId) Then
                examByDepartment.Add(departmentId,
                    Number(Scalar(connection, transaction,
                        "SELECT ISNULL(MAX(ExamNo),0) FROM dbo.TblItem " &
                        "WITH (UPDLOCK,HOLDLOCK) WHERE EiadaNo=@id",
                        P("@id", departmentId))))
            End If
            examByDepartment(departmentId) += 1
            Dim englishName = If(String.Equals(item.Kind, "Lab", StringComparison.OrdinalIgnoreCase),
                Regex.Replace(If(item.EnglishName, "").Trim(), "\s+", " "),
                String.Empty)
            ' Lab items must have an English name, which becomes both the item name and its second
            ' name.
            If String.Equals(item.Kind, "Lab", StringComparison.OrdinalIgnoreCase) AndAlso
               englishName.Length = 0 Then
                Throw New InvalidOperationException(
                    "اسم التحليل الإنجليزي غير موجود في الدليل: " & item.Key)
            End If

            ' Template items are created through the same item creation service as user-created items.
            Dim request = New VelratoItemCreationRequest With {
                .ItemName = If(englishName.Length > 0, englishName, item.Name),
                .IsApprovedSystemGenerated = True,
                .ItemCategoryID = categories(item.Kind),
                .UnitName = "خدمة", .UnitSalePrice = item.Price, .SaveUser = userId,
                .AdditionalItemValues = New Dictionary(Of String, Object)(
                    StringComparer.OrdinalIgnoreCase) From {
                    {"EiadaNo", departmentId}, {"ExamNo", examByDepartment(departmentId)},
                    {"ItemType", "1"}, {"ItemCurrID", currencyId},
                    {"ItemSecondName", If(englishName.Length > 0, englishName, If(item.EnglishName, ""))},
                    {"ItemSar", item.Price}, {"ItemSarJ", 0D}, {"ItemCost", 0D},
                    {"ItemMelsavel", 0D}, {"IsKashf", If(item.IsConsultation, 1, 0)},
                    {"IsMorajaa", 0}, {"IsRoom", 0}, {"LabMahlolNo", 0},
                    {"ItemStopPay", 0}, {"ItemStopHaraka", 0}, {"HideItem", 0},
                    {"ItemNote", "المصدر: " & template.SourceFileName & " / " & item.SourceSheet & " / " &
                     item.SourceRow.ToString(CultureInfo.InvariantCulture) &
                     If(String.IsNullOrWhiteSpace(item.SourceName),
                        "", " / " & item.SourceName)}}}
            ' Any failure reported by the service, or a missing item or unit id, throws, so the
            ' whole Apply transaction rolls back.
            Dim createdItem = VelratoItemCreationService.CreateItemWithinTransaction(
                request, connection, transaction)
            If Not createdItem.IsSuccess Then Throw New InvalidOperationException(
                createdItem.UserMessage & " " & createdItem.Diagnostic)
            If createdItem.ItemID <= 0 OrElse createdItem.UnitID <= 0 Then _
                Throw New InvalidOperationException("لم يكتمل إنشاء الخدمة ووحدتها.")
            ' The map row is added only after the item exists, so a rerun skips exactly the items
            ' this run created.
            AddMap(connection, transaction, "Item", item.Key,
                createdItem.ItemID, userId, sourceTemplateKey)
            result.CreatedItems += 1
        Next
    End Sub
    ''' <summary>
    ''' Maps each item Kind to the name of the root-level category used for it. The keys must match
    ''' the Kind values that ReadTemplate accepts.
    ''' </summary>
    Private Shared Function CategoryDefinitions() As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {
            {"Service", "خدمات المستشفى"},
            {"Operation", "عمليات المستشفى"},
            {"Lab", "تحاليل المستشفى"}}
    End Function

    ''' <summary>
    ''' Looks for a root category by exact name. Returns 0 when it is absent and throws on
    ''' duplicates, or when the match is deleted or inactive, so such a category is neither reused
    ''' nor shadowed by a second one.
    ''' </summary>
    Private Shared Function FindCategory(ByVal connection As SqlConnection,
                                         ByVal transaction As SqlTransaction,
                                         ByVal name As String) As Long
        Dim categories = Query(connection, transaction,
            "SELECT CategoryID,IsActive,Del FROM dbo.TblItemCategory " &
            "WHERE CategoryName=@name AND ParentCategoryID IS NULL",
            P("@name", name))
        If categories.Rows.Count > 1 Then Throw New InvalidOperationException(
            "تصنيف المستشفى مكرر: " & name)
        If categories.Rows.Count = 1 Then
            ' A deleted or inactive category is not reused.
            If Number(categories.Rows(0)("Del")) <> 0 OrElse
               categories.Rows(0).IsNull("IsActive") OrElse
               Not Convert.ToBoolean(categories.Rows(0)("IsActive")) Then
                Throw New InvalidOperationException(
                    "تصنيف المستشفى محذوف أو موقوف: " & name)
            End If
            Return Number(categories.Rows(0)("CategoryID"))
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Dry run for catalog writes. It checks that existing hospital categories are found in the
    ''' loaded category hierarchy, that new category codes cannot overflow, and that the default
    ''' item-code series can produce pendingItems unused codes. The series is only read, so
    ''' NextNumber stays unchanged.
    ''' </summary>
    Private Shared Sub ValidateCatalogSetup(ByVal connection As SqlConnection,
                                            ByVal transaction As SqlTransaction,
                                            ByVal pendingItems As Integer)
        Dim hierarchy = VelratoItemCategoryHierarchyService.Load(connection, transaction)
        Dim pendingCategories As Integer = 0
        For Each categoryName In CategoryDefinitions().Values
            Dim categoryId = FindCategory(connection, transaction, categoryName)
            If categoryId > 0 Then
                hierarchy.GetCategory(categoryId)
            Else
                pendingCategories += 1
            End If
        Next
        ' New category codes are the highest numeric code plus one per new category. With a
        ' highest code of 40 and two pending categories, the codes would be 41 and 42.
        If pendingCategories > 0 AndAlso
           Number(Scalar(connection, transaction,
               "SELECT ISNULL(MAX(TRY_CONVERT(bigint,CategoryCode)),0) FROM dbo.TblItemCategory")) >
           Long.MaxValue - pendingCategories Then
            Throw New InvalidOperationException("تعذر توليد أرقام تصنيفات المستشفى.")
        End If

        If pendingItems = 0 Then Return
        Dim series = Query(connection, transaction,
            "SELECT SeriesID,Prefix,Suffix,DigitCount,NextNumber " &
            "FROM dbo.TblItemCodeSeries WHERE IsDefault=1 AND IsActive=1 AND Del=0 " &
            "ORDER BY SeriesID")
        ' Exactly one active, undeleted default series must exist; zero or several stop the setup.
        If series.Rows.Count <> 1 Then Throw New InvalidOperationException(
            "يجب تحديد سلسلة افتراضية واحدة فعالة لترقيم الأصناف.")
        Dim row = series.Rows(0)
        If row.IsNull("DigitCount") OrElse row.IsNull("NextNumber") Then _
            Throw New InvalidOperationException("إعدادات سلسلة ترقيم الأصناف غير مكتملة.")
        Dim nextNumber = Number(row("NextNumber"))
        Dim digitCount = Convert.ToInt32(row("DigitCount"), CultureInfo.InvariantCulture)
        ' Simulates code allocation: each pending item takes the next number whose formatted code
        ' is not already an item code, skipping used ones. Example: NextNumber 100, two pending
        ' items, and the code for 101 already taken, so the items would use 100 and 102.
        For index = 1 To pendingItems
            Do
                If nextNumber = Long.MaxValue Then Throw New InvalidOperationException(
                    "وصلت سلسلة ترقيم الأصناف إلى الحد الأقصى.")
                Dim code = SilaItemMasterCore.FormatSeriesCode(
                    Convert.ToString(row("Prefix")), nextNumber, digitCount,
                    Convert.ToString(row("Suffix")))
                nextNumber += 1
                If Scalar(connection, transaction,
                          "SELECT TOP(1) 1 FROM dbo.TblItem WHERE ItemCode=@code",
                          P("@code", code)) Is Nothing Then Exit Do
            Loop
        Next
    End Sub

    ''' <summary>
    ''' Returns the matching root category, or creates one under an application lock with the next
    ''' numeric code as text, SortOrder 0, active and non-system.
    ''' </summary>
    Private Shared Function EnsureCategory(ByVal connection As SqlConnection,
                                           ByVal transaction As SqlTransaction,
                                           ByVal name As String,
                                           ByVal userId As Long) As Long
        AcquireLock(connection, transaction, "Sila:ItemMaster:CategoryCode")
        Dim existingId = FindCategory(connection, transaction, name)
        If existingId > 0 Then Return existingId
        ' TRY_CONVERT turns non-numeric codes into NULL, which MAX ignores. Codes 7 and X1
        ' therefore give a next code of 8.
        Dim nextCode = Number(Scalar(connection, transaction,
            "SELECT ISNULL(MAX(TRY_CONVERT(bigint,CategoryCode)),0)+1 " &
            "FROM dbo.TblItemCategory WITH (UPDLOCK,HOLDLOCK)"))
        Return Number(Scalar(connection, transaction,
            "DECLARE @Inserted TABLE(ID bigint); " &
            "INSERT dbo.TblItemCategory(CategoryCode,CategoryName,ParentCategoryID,SortOrder," &
            "IsActive,IsSystem,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.CategoryID INTO @Inserted " &
            "VALUES(@code,@name,NULL,0,1,0,@user,CONVERT(date,SYSDATETIME())," &
            "CONVERT(time(7),SYSDATETIME()),0); SELECT ID FROM @Inserted;",
            P("@code", nextCode.ToString(CultureInfo.InvariantCulture)),
            P("@name", name), P("@user", userId)))
    End Function

    ''' <summary>
    ''' The base currency comes from the first general settings row by IDNumber and must exist
    ''' exactly once in TblCurrency. A value of 0, a missing row or a dangling id throws.
    ''' </summary>
    Private Shared Function CurrentCurrency(ByVal connection As SqlConnection,
                                            ByVal transaction As SqlTransaction) As Long
        Dim id = Number(Scalar(connection, transaction,
            "SELECT TOP(1) CurrID FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"))
        If id <= 0 OrElse Number(Scalar(connection, transaction,
                "SELECT COUNT(*) FROM dbo.TblCurrency WHERE CurrID=@id", P("@id", id))) <> 1 Then
            Throw New InvalidOperationException("العملة الأساسية غير محددة في إعدادات النظام.")
        End If
        Return id
    End Function

    ''' <summary>
    ''' Returns the user's store only when TblUser has a StoreID column, the user has a positive
    ''' store, and that store exists; otherwise 0. A missing row makes Scalar return Nothing, which
    ''' Number turns into 0.
    ''' </summary>
    Private Shared Function DefaultStore(ByVal connection As SqlConnection,
                                         ByVal transaction As SqlTransaction,
                                         ByVal userId As Long) As Long
        If Not ColumnExists(connection, transaction, "TblUser", "StoreID") Then Return 0
        Dim assignedStoreId = Number(Scalar(connection, transaction,
            "SELECT TOP(1) StoreID FROM dbo.TblUser WHERE UserNo=@user", P("@user", userId)))
        If assignedStoreId <= 0 Then Return 0
        Return Number(Scalar(connection, transaction,
            "SELECT StoreID FROM dbo.TblStore WHERE StoreID=@id", P("@id", assignedStoreId)))
    End Function

    ''' <summary>
    ''' Returns the target id recorded for a template key and entity type, or 0 when nothing is
    ''' mapped. The query has no Del filter.
    ''' </summary>
    Private Shared Function ReadMap(ByVal connection As SqlConnection,
                                    ByVal transaction As SqlTransaction,
                                    ByVal entity As String,
                                    ByVal key As String,
                                    Optional ByVal sourceTemplateKey As String = "Hospital2026") As Long
        Return Number(Scalar(connection, transaction,
            "SELECT TargetID FROM dbo.TblHospitalTemplateMap WHERE TemplateKey=@template AND EntityType=@entity " &
            "AND SourceKey=@key", P("@template", sourceTemplateKey),
            P("@entity", entity), P("@key", key)))
    End Function

    ''' <summary>
    ''' Records which row a template key produced. Callers write it only after ReadMap returned 0
    ''' for the same key in the same transaction.
    ''' </summary>
    Private Shared Sub AddMap(ByVal connection As SqlConnection,
                              ByVal transaction As SqlTransaction,
                              ByVal entity As String,
                              ByVal key As String,
                              ByVal id As Long,
                              ByVal userId As Long,
                              Optional ByVal sourceTemplateKey As String = "Hospital2026")
        Execute(connection, transaction,
            "INSERT dbo.TblHospitalTemplateMap(TemplateKey,EntityType,SourceKey,TargetID," &
            "SaveUser,SaveDate,SaveTime,Del) " &
            "VALUES(@template,@entity,@key,@id,@user,CONVERT(date,SYSDATETIME())," &
            "CONVERT(time(7),SYSDATETIME()),0)",
            P("@template", sourceTemplateKey), P("@entity", entity), P("@key", key),
            P("@id", id), P("@user", userId))
    End Sub

    ''' <summary>
    ''' Updates or inserts the template's state row with BaseReady 1, the given catalog flag, the
    ''' version and the hash. The existence test has no Del filter, so an existing row for the key
    ''' is updated in place rather than duplicated.
    ''' </summary>
    Private Shared Sub SaveState(ByVal connection As SqlConnection,
                                 ByVal transaction As SqlTransaction,
                                 ByVal catalogReady As Boolean,
                                 ByVal userId As Long,
                                 ByVal template As HospitalBootstrapTemplate)
        Execute(connection, transaction,
            "IF EXISTS(SELECT 1 FROM dbo.TblHospitalTemplateState WHERE TemplateKey=@key) " &
            "UPDATE dbo.TblHospitalTemplateState SET BaseReady=1,CatalogReady=@catalog," &
            "TemplateVersion=@version,SourceSha256=@hash,EditUser=@user," &
            "EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME()) " &
            "WHERE TemplateKey=@key ELSE " &
            "INSERT dbo.TblHospitalTemplateState(TemplateKey,TemplateVersion,SourceSha256,BaseReady," &
            "CatalogReady,SaveUser,SaveDate,SaveTime,Del) VALUES(@key,@version,@hash,1,@catalog," &
            "@user,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0)",
            P("@key", template.TemplateKey), P("@catalog", If(catalogReady, 1, 0)), P("@version", template.Version),
            P("@hash", template.SourceSha256), P("@user", userId))
    End Sub
    ''' <summary>
    ''' Allows renaming a clinic's account only when all of these hold: the name really changes, the
    ''' account still carries exactly the old clinic name, it sits under the expected type account,
    ''' no TreeID_ setting points at it, no other clinic uses it, and it has no child accounts. In
    ''' every other case the account name is kept.
    ''' </summary>
    Private Shared Function CanRenameClinicAccount(ByVal connection As SqlConnection,
                                                   ByVal transaction As SqlTransaction,
                                                   ByVal account As DataRow,
                                                   ByVal settings As DataRow,
                                                   ByVal clinicId As Long,
                                                   ByVal oldClinicName As String,
                                                   ByVal newClinicName As String,
                                                   ByVal expectedParentId As Long) _
            As Boolean
        ' oldClinicName is normalized before being compared with the already normalized new name.
        ' The account name must equal the raw old name, so an account renamed by hand is left
        ' alone.
        If String.Equals(NormalizeName(oldClinicName), newClinicName, StringComparison.Ordinal) OrElse
           Not String.Equals(Convert.ToString(account("TreeName")),
               oldClinicName, StringComparison.Ordinal) Then Return False
        Dim accountId = Number(account("TreeID"))
        If Number(account("TreeParentID")) <> expectedParentId Then Return False
        For Each column As DataColumn In settings.Table.Columns
            If column.ColumnName.StartsWith("TreeID_", StringComparison.OrdinalIgnoreCase) AndAlso
               Number(settings(column)) = accountId Then Return False
        Next
        If Scalar(connection, transaction,
            "SELECT TOP(1) 1 FROM dbo.TblEiada WHERE TreeID=@tree AND EiadaNo<>@clinic",
            P("@tree", accountId), P("@clinic", clinicId)) IsNot Nothing Then Return False
        Return Scalar(connection, transaction,
            "SELECT TOP(1) 1 FROM dbo.TblTree WHERE TreeParentID=@tree",
            P("@tree", accountId)) Is Nothing
    End Function

    ''' <summary>
    ''' Creates or completes one department type and its account under the configured group account,
    ''' in a short locked transaction. Errors are returned in Message instead of being thrown, and
    ''' counters go into a throwaway result.
    ''' </summary>
    Public Shared Function SaveClinicType(ByVal connectionString As String,
                                          ByVal name As String,
                                          ByVal userId As Long) _
            As HospitalClinicTypeSaveResult
        Dim result As New HospitalClinicTypeSaveResult
        Try
            If String.IsNullOrWhiteSpace(name) Then
                Throw New InvalidOperationException("الرجاء إدخال اسم نوع القسم.")
            End If
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Execute(connection, Nothing, "SET XACT_ABORT ON")
                Using transaction As SqlTransaction =
                        connection.BeginTransaction(IsolationLevel.Serializable)
                    AcquireLock(connection, transaction, BootstrapLock)
                    ValidateSchema(connection, transaction, False, True)
                    ValidateMedicalDatabase(connection, transaction)
                    ' The group account must already be configured; unlike Apply, this path never
                    ' creates it.
                    Dim groupAccountId = Number(TreeSettings(connection, transaction)(
                        "TreeID_HospitalEiada"))
                    If groupAccountId <= 0 Then Throw New InvalidOperationException(
                        "حدد حساب الأقسام والعيادات في إعدادات دليل الحسابات أولاً.")
                    Dim binding = ResolveClinicTypeAccount(connection, transaction,
                        0, NormalizeName(name), groupAccountId,
                        CurrentCurrency(connection, transaction), userId,
                        New HospitalBootstrapResult)
                    ' Without Commit, disposing the transaction at the end of the Using block
                    ' rolls it back. That is how a thrown error undoes partial writes in this
                    ' method.
                    transaction.Commit()
                    result.EiadaTypeNo = binding.TypeID
                    result.TreeID = binding.AccountID
                    result.Success = True
                End Using
            End Using
        Catch ex As Exception
            result.Message = "لم يتم حفظ نوع القسم أو حسابه: " & ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Inserts or updates one clinic and keeps its account aligned. The type and its account are
    ''' resolved or created. An existing clinic's account is moved under the new type account when
    ''' it is unused and renamed when allowed; a clinic without an account gets a new one. A given
    ''' store must exist. Errors roll back and are returned in Message.
    ''' </summary>
    Public Shared Function SaveClinic(ByVal connectionString As String,
                                      ByVal request As HospitalClinicSaveRequest,
                                      ByVal userId As Long) _
            As HospitalClinicSaveResult
        Dim result As New HospitalClinicSaveResult
        Try
            If request Is Nothing OrElse String.IsNullOrWhiteSpace(request.EiadaName) OrElse
               String.IsNullOrWhiteSpace(request.EiadaTypeName) Then
                Throw New InvalidOperationException("الرجاء إدخال اسم القسم ونوع القسم.")
            End If
            If request.ExistingEiadaNo < 0 Then Throw New InvalidOperationException(
                "رقم القسم غير صالح.")
            Dim clinicName = NormalizeName(request.EiadaName)
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Execute(connection, Nothing, "SET XACT_ABORT ON")
                Using transaction As SqlTransaction =
                        connection.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        AcquireLock(connection, transaction, BootstrapLock)
                        ValidateSchema(connection, transaction, False, True)
                        ValidateMedicalDatabase(connection, transaction)
                        Dim settings = TreeSettings(connection, transaction)
                        Dim groupAccountId = Number(settings(
                            "TreeID_HospitalEiada"))
                        If groupAccountId = 0 Then Throw New InvalidOperationException(
                            "حدد حساب الأقسام والعيادات في إعدادات دليل الحسابات أولاً.")
                        RequireAccount(connection, transaction, groupAccountId)
                        ' The name check excludes the clinic being edited, so saving a clinic
                        ' under its own name passes.
                        If FindClinicsByName(connection, transaction, clinicName,
                                request.ExistingEiadaNo).Rows.Count > 0 Then
                            Throw New InvalidOperationException(
                                "اسم القسم موجود بالفعل؛ افتح السجل الموجود لتعديله.")
                        End If
                        Dim currencyId = CurrentCurrency(connection, transaction)
                        Dim departmentType = ResolveClinicTypeAccount(connection, transaction,
                            request.EiadaTypeNo, request.EiadaTypeName, groupAccountId,
                            currencyId, userId, New HospitalBootstrapResult)
                        Dim typeId = departmentType.TypeID
                        Dim accountId As Long = 0
                        Dim oldClinicName = ""
                        If request.ExistingEiadaNo > 0 Then
                            ' UPDLOCK and HOLDLOCK hold the clinic row for the rest of the
                            ' transaction before its account is changed.
                            Dim current = Query(connection, transaction,
                                "SELECT TreeID,EiadaName FROM dbo.TblEiada WITH (UPDLOCK,HOLDLOCK) " &
                                "WHERE EiadaNo=@id AND ISNULL(Del,0)<>1",
                                P("@id", request.ExistingEiadaNo))
                            If current.Rows.Count <> 1 Then Throw New InvalidOperationException(
                                "القسم المحدد غير موجود أو تم حذفه. أعد تحميل البيانات.")
                            accountId = Number(current.Rows(0)("TreeID"))
                            oldClinicName = Convert.ToString(current.Rows(0)("EiadaName"))
                        End If
                        ' An existing clinic with TreeID 0 falls into the Else branch and gets a
                        ' new account, just like a new clinic.
                        If accountId > 0 Then
                            Dim account = RequireAccount(connection, transaction,
                                                         accountId)
                            If Number(account("TreeParentID")) <>
                               departmentType.AccountID Then
                                If Not CanRelocateAccount(connection, transaction,
                                        accountId, settings, "") Then
                                    Throw New InvalidOperationException(
                                        "لا يمكن نقل حساب القسم إلى نوعه الجديد " &
                                        "لأنه مستخدم بحركات أو حسابات فرعية.")
                                End If
                                RelocateAccount(connection, transaction,
                                    accountId, departmentType.AccountID, userId)
                                ' Reloaded because the move changed the parent, number and level
                                ' that CanRenameClinicAccount checks.
                                account = RequireAccount(connection, transaction, accountId)
                            End If
                            If CanRenameClinicAccount(connection, transaction,
                                    account, settings,
                                    request.ExistingEiadaNo,
                                    oldClinicName, clinicName,
                                    departmentType.AccountID) Then
                                ' Another live account with the new name under the same parent
                                ' would make the names ambiguous, so the rename is refused.
                                Dim duplicateId = ExactAccount(connection, transaction,
                                                               Number(account("TreeParentID")),
                                                               clinicName)
                                If duplicateId > 0 AndAlso duplicateId <> accountId Then
                                    Throw New InvalidOperationException(
                                        "اسم الحساب مستخدم لقسم آخر؛ لم يتم تعديل الحساب.")
                                End If
                                Execute(connection, transaction,
                                    "UPDATE dbo.TblTree SET TreeName=@name,EditUser=@user," &
                                    "EditDate=CONVERT(date,SYSDATETIME())," &
                                    "EditTime=CONVERT(time(7),SYSDATETIME()) WHERE TreeID=@id",
                                    P("@name", clinicName), P("@user", userId),
                                    P("@id", accountId))
                            End If
                        Else
                            accountId = EnsureAccount(connection, transaction,
                                departmentType.AccountID, clinicName, currencyId,
                                userId, New HospitalBootstrapResult)
                        End If
                        ' An explicit store takes precedence; otherwise the user's default store
                        ' is used, which can be 0.
                        Dim storeId = If(request.StoreID > 0,
                            request.StoreID,
                            DefaultStore(connection, transaction, userId))
                        ' Store 0 is accepted and stored as is; any positive id must exist.
                        If storeId > 0 AndAlso Number(Scalar(connection, transaction,
                                "SELECT COUNT(*) FROM dbo.TblStore WHERE StoreID=@id",
                                P("@id", storeId))) <> 1 Then
                            Throw New InvalidOperationException("المخزن المحدد غير موجود.")
                        End If
                        Dim parameters = New SqlParameter() {
                            P("@name", clinicName), P("@tree", accountId),
                            P("@type", typeId), P("@store", storeId),
                            P("@all", request.AllDocExam),
                            P("@investor", request.MostatmerNum),
                            P("@ratio", If(request.MostatmerNisba, "")),
                            P("@user", userId)}
                        If request.ExistingEiadaNo = 0 Then
                            result.EiadaNo = Number(Scalar(connection, transaction,
                                "INSERT dbo.TblEiada(EiadaName,TreeID,EiadaTypeNo,StoreID," &
                                "AllDocExam,MostatmerNum,MostatmerNisba,SaveUser,SaveDate," &
                                "SaveTime,Del) OUTPUT INSERTED.EiadaNo " &
                                "VALUES(@name,@tree,@type,@store,@all,@investor,@ratio,@user," &
                                "CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0)",
                                parameters))
                        Else
                            ' The insert parameters are reused for the update, with the clinic id
                            ' added.
                            Dim updateParameters =
                                New List(Of SqlParameter)(parameters)
                            updateParameters.Add(P("@id", request.ExistingEiadaNo))
                            Execute(connection, transaction,
                                "UPDATE dbo.TblEiada SET EiadaName=@name,TreeID=@tree," &
                                "EiadaTypeNo=@type,StoreID=@store,AllDocExam=@all," &
                                "MostatmerNum=@investor,MostatmerNisba=@ratio,EditUser=@user," &
                                "EditDate=CONVERT(date,SYSDATETIME())," &
                                "EditTime=CONVERT(time(7),SYSDATETIME()) WHERE EiadaNo=@id",
                                updateParameters.ToArray())
                            result.EiadaNo = request.ExistingEiadaNo
                        End If
                        transaction.Commit()
                        result.TreeID = accountId
                        result.Success = True
                        result.Message = "تم حفظ القسم وحسابه بنجاح."
                    Catch
                        ' Rollback errors are swallowed and the original exception is rethrown to
                        ' the outer handler, which builds the message.
                        Try
                            transaction.Rollback()
                        Catch ex As InvalidOperationException
                        Catch ex As SqlException
                        End Try
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            result.Message = "لم يتم حفظ القسم أو حسابه: " & ex.Message
        End Try
        Return result
    End Function

#Region "Data Access"
    ''' <summary>
    ''' sp_getapplock returns a negative code on timeout, deadlock or error, and each of these is
    ''' reported as another setup running. The lock is owned by the transaction, so it must be taken
    ''' inside one and is released at commit or rollback.
    ''' </summary>
    Private Shared Sub AcquireLock(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal resource As String)
        If Number(Scalar(connection, transaction,
            "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@resource," &
            "@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; SELECT @r;",
            P("@resource", resource))) < 0 Then Throw New InvalidOperationException(
            "عملية تجهيز أخرى تعمل حالياً. أعد المحاولة بعد انتهائها.")
    End Sub

    ''' <summary>
    ''' Only the dbo schema is checked.
    ''' </summary>
    Private Shared Function TableExists(ByVal connection As SqlConnection,
                                        ByVal transaction As SqlTransaction,
                                        ByVal table As String) As Boolean
        Return Number(Scalar(connection, transaction,
            "SELECT COUNT(*) FROM sys.tables WHERE schema_id=SCHEMA_ID(N'dbo') AND name=@name",
            P("@name", table))) = 1
    End Function

    ''' <summary>
    ''' COL_LENGTH yields NULL when the table or the column does not exist, and ExecuteScalar
    ''' returns that NULL as DBNull.Value.
    ''' </summary>
    Private Shared Function ColumnExists(ByVal connection As SqlConnection,
                                         ByVal transaction As SqlTransaction,
                                         ByVal table As String,
                                         ByVal column As String) As Boolean
        Return Scalar(connection, transaction,
            "SELECT COL_LENGTH(@table,@column)", P("@table", "dbo." & table),
            P("@column", column)) IsNot DBNull.Value
    End Function
    ''' <summary>
    ''' Strings are bound as NVARCHAR(MAX), so Unicode text is passed intact whatever its length.
    ''' Other values let SqlParameter infer the type, and Nothing becomes DBNull.
    ''' </summary>
    Private Shared Function P(ByVal name As String, ByVal value As Object) As SqlParameter
        Return If(TypeOf value Is String,
            New SqlParameter(name, SqlDbType.NVarChar, -1) With {
                .Value = value},
            New SqlParameter(name, If(value, DBNull.Value)))
    End Function

    ''' <summary>
    ''' Treats Nothing and DBNull as 0, so missing scalar results and NULL columns read as zero.
    ''' Non-numeric values throw from Convert.
    ''' </summary>
    Private Shared Function Number(ByVal value As Object) As Long
        Return If(value Is Nothing OrElse value Is DBNull.Value, 0L,
            Convert.ToInt64(value, CultureInfo.InvariantCulture))
    End Function
    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query returns no rows. All
    ''' three helpers run on the given transaction with a 120-second timeout.
    ''' </summary>
    Private Shared Function Scalar(ByVal connection As SqlConnection,
                                   ByVal transaction As SqlTransaction,
                                   ByVal sql As String,
                                   ByVal ParamArray parameters() As SqlParameter) As Object
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            command.Parameters.AddRange(parameters)
            Return command.ExecuteScalar()
        End Using
    End Function

    Private Shared Sub Execute(ByVal connection As SqlConnection,
                               ByVal transaction As SqlTransaction,
                               ByVal sql As String,
                               ByVal ParamArray parameters() As SqlParameter)
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            command.Parameters.AddRange(parameters)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The connection is already open, so the adapter fills the table without opening or closing
    ''' it.
    ''' </summary>
    Private Shared Function Query(ByVal connection As SqlConnection,
                                  ByVal transaction As SqlTransaction,
                                  ByVal sql As String,
                                  ByVal ParamArray parameters() As SqlParameter) As DataTable
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            command.Parameters.AddRange(parameters)
            Using adapter As New SqlDataAdapter(command)
                Dim table As New DataTable
                adapter.Fill(table)
                Return table
            End Using
        End Using
    End Function
#End Region
    ''' <summary>
    ''' Pairs a department type number with its account id. Departments are created with that type,
    ''' and their accounts are placed under AccountID.
    ''' </summary>
    Private Class DepartmentTypeBinding
        Public Property TypeID As Long
        Public Property AccountID As Long
    End Class
End Class
