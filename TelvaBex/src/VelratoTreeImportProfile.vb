' Imports accounts into the chart-of-accounts table dbo.TblTree in three stages: checks on each
' row and on the whole batch, a lookup pass against the database, and a transactional save. The
' lookup pass resolves the parent account, the account number and the cost center into
' row.ResolvedIds ("ParentID", "KeepNumber", "TreeCostID") and attaches errors, warnings or
' suggestions. Save reads those ids back but checks the parent, number uniqueness and cost-center
' permission again under lock, because the database may have changed since the preview. The Shared
' helpers take the connection and transaction as arguments, and a Nothing transaction, as the
' lookup pass passes, skips the update locks in CheckParentById.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' ملف استيراد «الحسابات» (TblTree).
''' يحلّ اسم الحساب الرئيسي إلى TreeID، ولا يأخذ رقم الحساب إلا إذا كان يبدأ برقم أب
''' قائم في النطاق نفسه، وإلا يُحسب تلقائياً. الحفظ يحجز قفل الترقيم ويفحص المكررات
''' لحظة الحفظ ويلتزم بالترقيم وبصلاحيات مراكز التكلفة.
''' </summary>
Public NotInheritable Class VelratoTreeImportProfile
    Inherits SilaImportProfile

    ''' <summary>أقصى مستوى: مماثل لقيد النظام نفسه.</summary>
    Public Const MaximumLevel As Long = 10

    ''' <summary>
    ''' Column definitions matched against incoming headers through the alias arrays; TreeName is
    ''' the only entry whose fourth argument is True, the balance columns carry SummarySum, and
    ''' TreeNumDoted and TreeType are declared through IgnoredColumn because Save derives them from
    ''' the numbering result and the parent or context.
    ''' </summary>
    Private Shared ReadOnly ColumnList As IList(Of VelratoImportColumnDefinition) =
        New List(Of VelratoImportColumnDefinition) From {
            New VelratoImportColumnDefinition("TreeName", "اسم الحساب", SilaImportColumnType.Text, True,
                New String() {"الاسم", "اسم العميل", "اسم المورد", "Account Name", "Name"}) With {.Width = 220},
            New VelratoImportColumnDefinition("MobileNo", "رقم الهاتف", SilaImportColumnType.Text, False,
                New String() {"الهاتف", "الجوال", "رقم الجوال", "موبايل", "Mobile", "Phone"}),
            New VelratoImportColumnDefinition("ContCode", "رمز الدولة", SilaImportColumnType.Text, False,
                New String() {"مفتاح الدولة", "Country Code"}),
            New VelratoImportColumnDefinition("TreeAddress", "العنوان", SilaImportColumnType.Text, False,
                New String() {"Address"}),
            New VelratoImportColumnDefinition("TreeGroup", "المجموعة", SilaImportColumnType.Text, False,
                New String() {"مجموعة العملاء", "Group"}),
            New VelratoImportColumnDefinition("TreeCost", "مركز التكلفة", SilaImportColumnType.Text, False,
                New String() {"TreeCostID", "Cost Center"}),
            New VelratoImportColumnDefinition("MelsavelFirstMa", "رصيد أول المدة - مدين", SilaImportColumnType.Decimal, False,
                New String() {"رصيد أول المدة مدين", "مدين", "Debit"}) With {.SummarySum = True, .Width = 130},
            New VelratoImportColumnDefinition("MelsavelFirstDa", "رصيد أول المدة - دائن", SilaImportColumnType.Decimal, False,
                New String() {"رصيد أول المدة دائن", "دائن", "Credit"}) With {.SummarySum = True, .Width = 130},
            New VelratoImportColumnDefinition("TreeNote", "ملاحظات", SilaImportColumnType.Text, False,
                New String() {"ملاحظة", "Note"}),
            New VelratoImportColumnDefinition("TreeDetails", "بيانات إضافية", SilaImportColumnType.Text, False,
                New String() {"بيانات اضافة", "بيانات اضافية", "تفاصيل"}),
            New VelratoImportColumnDefinition("TreeNum", "رقم الحساب", SilaImportColumnType.Text, False,
                New String() {"Account Number", "Account No"}),
            New VelratoImportColumnDefinition("ParentAccount", "الحساب الرئيسي", SilaImportColumnType.Text, False,
                New String() {"الحساب الأب", "رقم الحساب الرئيسي", "Parent Account"}) With {.Width = 180},
            VelratoImportColumnDefinition.IgnoredColumn("TreeNumDoted", New String() {"الرقم المنقط"}),
            VelratoImportColumnDefinition.IgnoredColumn("TreeType", New String() {"نوع الحساب"})
        }

    ''' <summary>
    ''' Fixed identifier of this profile, distinct from the display Title below.
    ''' </summary>
    Public Overrides ReadOnly Property Key As String
        Get
            Return "Tree"
        End Get
    End Property

    Public Overrides ReadOnly Property Title As String
        Get
            Return "الحسابات"
        End Get
    End Property

    Public Overrides ReadOnly Property Columns As IList(Of VelratoImportColumnDefinition)
        Get
            Return ColumnList
        End Get
    End Property

    Public Overrides ReadOnly Property OffersBackup As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Runs the base checks first, then adds checks specific to accounts; it records problems on
    ''' the row and throws nothing.
    ''' </summary>
    Public Overrides Sub ValidateRow(ByVal row As SilaImportRow, ByVal context As VelratoImportHostContext)
        MyBase.ValidateRow(row, context)

        ' رصيد أول المدة يوضع في جانب واحد فقط: مدين أو دائن.
        Dim debit As Decimal = Math.Abs(row.GetDecimal("MelsavelFirstMa", 0D))
        Dim credit As Decimal = Math.Abs(row.GetDecimal("MelsavelFirstDa", 0D))
        ' The error is attached to the credit column only, so the row is flagged once even though
        ' both cells are involved.
        If debit <> 0D AndAlso credit <> 0D Then
            row.AddError("MelsavelFirstDa", "أدخل رصيد أول المدة مديناً أو دائناً، وليس الاثنين معاً.")
        End If

        ' Length limits apply to the text as returned by GetText; an absent cell is read with
        ' Length, so it is expected to come back as an empty string rather than Nothing.
        If row.GetText("MobileNo").Length > 20 Then row.AddError("MobileNo", "رقم الهاتف لا يتجاوز 20 خانة.")
        If row.GetText("ContCode").Length > 10 Then row.AddError("ContCode", "رمز الدولة لا يتجاوز 10 خانات.")
    End Sub

    ''' <summary>
    ''' Flags repeated account names within the imported data as warnings, not errors, so every such
    ''' row can still be saved.
    ''' </summary>
    Public Overrides Sub ValidateBatch(ByVal rows As IList(Of SilaImportRow), ByVal context As VelratoImportHostContext)
        ' Keys come from SilaImportTextNormalizer.KeyOf and are compared ordinally, so names that
        ' normalize to the same key count as duplicates even if their raw text differs.
        Dim seen As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
        For Each row As SilaImportRow In rows
            Dim key As String = SilaImportTextNormalizer.KeyOf(row.GetText("TreeName"))
            If key = "" Then Continue For
            Dim first As Integer
            If seen.TryGetValue(key, first) Then
                ' The message names the first row holding the name; for example, if rows 3 and 7
                ' share a name, row 7 is warned with a reference to row 3, and row 3 gets no
                ' warning.
                row.AddWarning("TreeName", "الاسم مكرر داخل البيانات مع السطر " + first.ToString(CultureInfo.InvariantCulture) + ".")
            Else
                seen.Add(key, row.RowNo)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tells the generic sniffer which field should receive a column that looks like account
    ''' numbers and which should receive a free-text column.
    ''' </summary>
    Public Overrides Function SniffColumns(ByVal cells As IList(Of String())) As IDictionary(Of Integer, String)
        Dim roles As New SilaImportColumnSniffer.Roles() With {.AccountField = "TreeNum", .TextField = "TreeName"}
        Return SilaImportColumnSniffer.Sniff(cells, roles)
    End Function

    ''' <summary>
    ''' Read-only preview pass with no transaction; every problem goes onto the rows, and the
    ''' returned preview object carries no data of its own.
    ''' </summary>
    Public Overrides Function ResolveLookups(ByVal rows As IList(Of SilaImportRow), ByVal context As VelratoImportHostContext) _
        As SilaImportLookupPreview
        Using connection As New SqlConnection(context.ConnectionString)
            connection.Open()
            ' The account lookup is loaded once and used for every row, both for resolving parent
            ' names and for the number checks.
            Dim lookup As VelratoImportAccountLookup = VelratoImportAccountLookup.Load(connection, Nothing)
            ' parentErrors and siblings cache one database query per distinct parent id, so many
            ' rows under the same parent cost one CheckParentById and one SiblingNames call.
            Dim parentErrors As New Dictionary(Of Long, String)()
            Dim siblings As New Dictionary(Of Long, HashSet(Of String))()
            ' Only numbers accepted as kept are recorded here; comparison ignores case, so two
            ' rows keeping the same number get an error on the later one.
            Dim numberSeen As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            Dim costCenters As List(Of Tuple(Of Long, String)) = LoadCostCenters(connection, Nothing)

            For Each row As SilaImportRow In rows
                ' Rows without a ParentAccount fall back to the parent chosen in the host context.
                Dim parentId As Long = context.TreeParentID
                If row.HasValue("ParentAccount") Then
                    ' An unresolved parent stops all further checks for the row; a suggestion,
                    ' when present, is attached before skipping.
                    Dim resolution As VelratoImportAccountResolution = lookup.Resolve(row.GetText("ParentAccount"), "", 0L)
                    If resolution.Account Is Nothing Then
                        row.AddError("ParentAccount", If(resolution.ErrorMessage <> "", resolution.ErrorMessage, "الحساب الرئيسي غير موجود في الدليل."))
                        If resolution.Suggestion = "" Then Continue For
                        row.AddSuggestion("ParentAccount", resolution.Suggestion)
                        Continue For
                    End If
                    ' A tolerant match is accepted but surfaced as a warning showing which account
                    ' was chosen.
                    If resolution.Tolerant Then row.AddWarning("ParentAccount", "طُبّق تطابق متسامح: " + resolution.Account.Display)
                    parentId = resolution.Account.TreeID
                End If

                ' Stored even when the parent came from the context, so Save always finds ParentID
                ' for rows that completed this pass.
                row.ResolvedIds("ParentID") = parentId

                Dim parentError As String = Nothing
                ' The cached value may be an empty string for a valid parent; only a non-empty
                ' text is treated as an error below.
                If Not parentErrors.TryGetValue(parentId, parentError) Then
                    parentError = CheckParentById(connection, Nothing, parentId)
                    parentErrors.Add(parentId, parentError)
                End If
                ' With no ParentAccount column value the error goes to field key "", meaning the
                ' default parent from the context is the one at fault.
                If parentError <> "" Then row.AddError(If(row.HasValue("ParentAccount"), "ParentAccount", ""), parentError)

                ' الحساب الإجمالي لا تُضاف تحته حسابات تحليلية إلا بصلاحية نوعه.
                Dim groupParty As String = ""
                ' The permission check runs only when the host supplied a CanCreateAccountType
                ' delegate; with Nothing, the restriction is not enforced here.
                If lookup.IsControl(parentId, groupParty) AndAlso context.CanCreateAccountType IsNot Nothing _
                        AndAlso Not context.CanCreateAccountType.Invoke(SilaSubLedgerControlService.PartyTypePermission(groupParty)) Then
                    row.AddError(If(row.HasValue("ParentAccount"), "ParentAccount", ""),
                                 "لا تملك صلاحية إضافة حسابات تحليلية تحت هذا الحساب الإجمالي.")
                End If

                Dim names As HashSet(Of String) = Nothing
                ' Sibling names are normalized with KeyOf, the same normalization ValidateBatch
                ' uses, so the lookup below matches on equal keys.
                If Not siblings.TryGetValue(parentId, names) Then
                    names = SiblingNames(connection, Nothing, parentId)
                    siblings.Add(parentId, names)
                End If
                If row.HasValue("TreeName") AndAlso names.Contains(SilaImportTextNormalizer.KeyOf(row.GetText("TreeName"))) Then
                    row.AddWarning("TreeName", "يوجد حساب بنفس الاسم تحت نفس الحساب الأب.")
                End If

                If row.HasValue("TreeNum") Then
                    ' Digits are normalized before every comparison, so the same value is used for
                    ' the in-file duplicate check, CanKeepNumber and FindNumber.
                    Dim candidate As String = VelratoImportValueParser.NormalizeDigits(row.GetText("TreeNum"))
                    Dim parentInfo As VelratoImportAccountInfo = lookup.ById(parentId)
                    Dim duplicateRow As Integer
                    ' A number repeated in the file is an error only if an earlier row already had
                    ' it accepted; numbers that fell back to automatic numbering are never
                    ' recorded here.
                    If numberSeen.TryGetValue(candidate, duplicateRow) Then
                        row.AddError("TreeNum", "رقم الحساب مكرر مع السطر " + duplicateRow.ToString(CultureInfo.InvariantCulture) + ".")
                    ElseIf (parentId = 0 OrElse parentInfo IsNot Nothing) AndAlso lookup.CanKeepNumber(candidate, parentInfo) Then
                        row.ResolvedIds("KeepNumber") = 1L
                        numberSeen.Add(candidate, row.RowNo)
                    Else
                        ' A rejected number is only a warning: the row stays saveable and Save
                        ' computes a number automatically because KeepNumber is not set.
                        Dim inUse As VelratoImportAccountInfo = lookup.FindNumber(candidate)
                        row.AddWarning("TreeNum", If(inUse IsNot Nothing,
                                           "الرقم مستعمل للحساب «" + inUse.TreeName + "»",
                                           "الرقم لا يبدأ برقم الحساب الرئيسي") + "؛ سيُحسب الرقم تلقائيًا.")
                    End If
                End If

                ' An empty cost-center cell leaves TreeCostID unresolved, and Save then decides
                ' the cost center from the context.
                Dim costText As String = row.GetText("TreeCost")
                If costText <> "" Then
                    ' ResolveCostCenter returns 0 both for no match and for an ambiguous name, and
                    ' both end up as the not-found error.
                    Dim centerId As Long = ResolveCostCenter(costCenters, costText)
                    If centerId > 0 Then
                        row.ResolvedIds("TreeCostID") = centerId
                        ' When the context locks the cost center, only the context's own
                        ' TreeCostID is allowed.
                        If context.AccountCostCenterLocked AndAlso centerId <> context.TreeCostID Then
                            row.AddError("TreeCost", "ليس لديك صلاحية اختيار مركز تكلفة آخر لهذا الحساب.")
                        End If
                    Else
                        row.AddError("TreeCost", "مركز التكلفة غير موجود.")
                    End If
                End If
            Next
        End Using
        Return New SilaImportLookupPreview()
    End Function

    Public Overrides Function SaveAsync(ByVal request As SilaImportSaveRequest) As Task(Of SilaImportSaveResult)
        ' Runs the whole synchronous save on a thread-pool thread; the database calls inside stay
        ' blocking.
        Return Task.Run(Function() Save(request))
    End Function

    Private Function Save(ByVal request As SilaImportSaveRequest) As SilaImportSaveResult
        ' A non-Nothing result means the preview has not been confirmed yet, and it is returned
        ' without touching the database.
        Dim pending As SilaImportSaveResult = SilaImportProfile.RequirePreviewConfirmation(request)
        If pending IsNot Nothing Then Return pending

        Dim context As VelratoImportHostContext = request.Context
        ' Rows with Valid or Warning status are saved; SavedCount and the success message later
        ' count exactly this list.
        Dim candidates As List(Of SilaImportRow) = request.Rows _
            .Where(Function(r) r.Status = SilaImportRowStatus.Valid OrElse r.Status = SilaImportRowStatus.Warning).ToList()
        Dim result As New SilaImportSaveResult()

        Using connection As New SqlConnection(context.ConnectionString)
            connection.Open()
            ' Serializable isolation together with the application lock keeps number checks and
            ' inserts from racing with another import running at the same time.
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                ' Kept outside the Try so the Catch can report which row was being saved when the
                ' failure happened.
                Dim current As SilaImportRow = Nothing
                Try
                    ' Must run before any number is checked or computed, since every later
                    ' uniqueness test depends on no other session numbering at the same time.
                    AcquireNumberingLock(connection, transaction)
                    ' The table's actual column list is read once, and InsertAccountCore inserts
                    ' only into columns that exist.
                    Dim columns As HashSet(Of String) = ExistingColumns(connection, transaction)
                    Dim lookup As VelratoImportAccountLookup = VelratoImportAccountLookup.Load(connection, transaction)

                    For index As Integer = 0 To candidates.Count - 1
                        current = candidates(index)
                        request.Progress?.Report("حفظ الحساب " + (index + 1).ToString(CultureInfo.InvariantCulture) +
                                                 " من " + candidates.Count.ToString(CultureInfo.InvariantCulture))

                        ' Rows that never went through ResolveLookups fall back to the context
                        ' parent, just as the lookup pass does.
                        Dim parentID As Long = If(current.ResolvedIds.ContainsKey("ParentID"),
                                                   current.GetResolvedId("ParentID"), context.TreeParentID)
                        ' Checked again inside the transaction with update locks, since the parent
                        ' may have gained postings or changed level after the preview.
                        Dim parentError As String = CheckParentById(connection, transaction, parentID)
                        If parentError <> "" Then Throw New InvalidOperationException(parentError)

                        Dim parent As VelratoImportAccountInfo = lookup.ById(parentID)
                        ' Parent id 0 is a top-level account; any other id must be present in the
                        ' lookup loaded inside this transaction.
                        If parentID <> 0 AndAlso parent Is Nothing Then Throw New InvalidOperationException("الحساب الرئيسي غير موجود.")

                        Dim parentNum As String = If(parent Is Nothing, "", parent.TreeNum)
                        Dim candidate As String = VelratoImportValueParser.NormalizeDigits(current.GetText("TreeNum"))
                        Dim number As SilaTreeNumbering.Result
                        ' All three conditions are re-evaluated at save time; if any fails, the
                        ' row silently falls back to automatic numbering. AndAlso short-circuiting
                        ' also keeps NumberExists, which parses the text as a decimal, from
                        ' running on a number that was not accepted.
                        If current.GetResolvedId("KeepNumber") = 1 AndAlso lookup.CanKeepNumber(candidate, parent) AndAlso
                               Not NumberExists(connection, transaction, candidate) Then
                            ' نأخذ رقم الحساب كما هو لأنه يبدأ برقم الأب وغير مستعمل لحظة الحفظ.
                            number = New SilaTreeNumbering.Result() With {
                                .TreeNum = candidate,
                                .TreeNumDoted = If(parentNum = "", candidate, parentNum + "-" + candidate.Substring(parentNum.Length))
                            }
                        Else
                            ' Automatic path: the next free number derived from the parent's
                            ' number.
                            number = NextNumberFor(connection, transaction, parentID, parentNum, context.TreeNumberingMode)
                        End If
                        ' IsValidNumber runs first so NumberExists only ever parses a numeric,
                        ' non-zero string; the existence test covers both the kept and the
                        ' computed number.
                        If Not IsValidNumber(number.TreeNum) OrElse NumberExists(connection, transaction, number.TreeNum) Then
                            Throw New InvalidOperationException("رقم حساب غير صالح أو مكرر: " + number.TreeNum)
                        End If

                        ' إذا كان الأب هو الحساب الافتراضي للواجهة ولم يُطلب استعمال بيانات الأب المخزنة
                        ' يؤخذ المستوى والنوع من إعداد الواجهة، وإلا من الحساب الأب نفسه.
                        Dim usesStoredParent As Boolean = Not context.UseStoredParentDetails AndAlso parentID = context.TreeParentID
                        ' The +1 applies to whichever level is chosen; for example, a context
                        ' parent level of 2 gives a new level of 3, and a top-level account gets
                        ' 0.
                        Dim level As Long = If(parent Is Nothing, 0, If(usesStoredParent, context.TreeParentLevel, parent.TreeLevel) + 1)
                        ' A top-level account or a context-driven parent takes the context
                        ' TreeType, with Nothing turned into an empty string.
                        Dim treeType As String = If(parent IsNot Nothing AndAlso Not usesStoredParent, parent.TreeType, If(context.TreeType, ""))
                        ' Only when stored parent details are requested is an empty type fatal;
                        ' otherwise an empty type is inserted as is.
                        If context.UseStoredParentDetails AndAlso String.IsNullOrWhiteSpace(treeType) Then Throw New InvalidOperationException("نوع الحساب الرئيسي غير محدد.")
                        Dim costCenterId As Long = current.GetResolvedId("TreeCostID")
                        ' A row without a cost-center cell inherits the context cost center when
                        ' stored details are requested or the center is locked; otherwise it keeps
                        ' the resolved value.
                        If (context.UseStoredParentDetails OrElse context.AccountCostCenterLocked) AndAlso Not current.HasValue("TreeCost") Then
                            costCenterId = context.TreeCostID
                        End If
                        ' Under a lock the final id must equal the context's; a supplied
                        ' cost-center text that did not resolve to a positive id is refused too.
                        ' The exception is caught below and rolls back the whole batch.
                        If context.AccountCostCenterLocked AndAlso
                               (costCenterId <> context.TreeCostID OrElse (current.HasValue("TreeCost") AndAlso costCenterId <= 0)) Then
                            Throw New UnauthorizedAccessException("ليس لديك صلاحية اختيار مركز تكلفة آخر لهذا الحساب.")
                        End If

                        ' The inserted TreeID is returned and reported per row, together with the
                        ' number actually used.
                        Dim treeId As Long = InsertAccountCore(connection, transaction, columns, parentID, level, number,
                                                                current.GetText("TreeName"), treeType, context.SysCurrID,
                                                                context.SaveUser, current, costCenterId)

                        result.RowResults.Add(New SilaImportRowResult() With {
                            .ClientKey = current.ClientKey, .Status = SilaImportRowStatus.Saved,
                            .EntityID = treeId, .Message = "رقم الحساب " + number.TreeNum
                        })
                    Next
                    ' Cancellation is checked only once, after all inserts and before commit, so
                    ' cancelling rolls back every inserted row.
                    request.Cancellation.ThrowIfCancellationRequested()
                    transaction.Commit()
                Catch ex As Exception
                    Try
                        ' The connection check and the swallowed exception keep a failed rollback
                        ' from hiding the original error reported below.
                        If transaction.Connection IsNot Nothing Then transaction.Rollback()
                    Catch
                    End Try
                    ' Every failure is all-or-nothing: the message is prefixed with the current
                    ' row number, and no row results are kept from rows already inserted.
                    Dim failure As SilaImportSaveResult = SilaImportSaveResult.Fail(
                        If(current Is Nothing, "", "صف " + current.RowNo.ToString(CultureInfo.InvariantCulture) + ": ") +
                        ex.Message + " — لم يحفظ أي حساب.")
                    If current IsNot Nothing Then
                        failure.RowResults.Add(New SilaImportRowResult() With {
                            .ClientKey = current.ClientKey, .Status = SilaImportRowStatus.Failed, .Message = ex.Message
                        })
                    End If
                    Return failure
                End Try
            End Using
        End Using

        result.Succeeded = True
        ' Reached only after a commit, so every candidate row was inserted.
        result.SavedCount = candidates.Count
        result.Message = "تم حفظ " + candidates.Count.ToString(CultureInfo.InvariantCulture) + " حساب."
        Return result
    End Function

    ''' <summary>
    ''' Returns "" when the parent can accept a child, or a message otherwise; parent id 0 (top
    ''' level) always passes.
    ''' </summary>
    Friend Shared Function CheckParentById(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal parentID As Long) As String
        If parentID = 0 Then Return ""
        ' With a transaction the parent row is read with UPDLOCK and HOLDLOCK, so its level and
        ' existence stay fixed until commit; in the preview, with no transaction, a plain read is
        ' used.
        Using command As New SqlCommand("SELECT TOP(1) TreeLevel FROM dbo.TblTree" & If(transaction Is Nothing, "", " WITH (UPDLOCK,HOLDLOCK)") & " WHERE TreeID=@ParentID",
                                        connection, transaction)
            command.Parameters.Add("@ParentID", SqlDbType.BigInt).Value = parentID
            Dim level As Object = command.ExecuteScalar()
            If level Is Nothing Then Return "الحساب الأب غير موجود."
            ' A NULL level counts as 0; a missing row gives Nothing from ExecuteScalar and the
            ' not-found message above.
            Dim value As Long = If(level Is DBNull.Value, 0, Convert.ToInt64(level, CultureInfo.InvariantCulture))
            ' The child would sit at the parent's level plus one, so a parent at level 9 is
            ' refused (9 + 1 reaches 10) while a parent at level 8 still accepts children.
            If value + 1 >= MaximumLevel Then Return "لا يـمـكن إضـافة فـرع جديد لـهذا الحساب لتجاوزه الحد الأقصى"
        End Using
        ' Any row in dbo.TblQaid referencing the parent blocks adding a child to it.
        Using movement As New SqlCommand("SELECT TOP(1) TreeID FROM dbo.TblQaid WHERE TreeID=@ParentID", connection, transaction)
            movement.Parameters.Add("@ParentID", SqlDbType.BigInt).Value = parentID
            If movement.ExecuteScalar() IsNot Nothing Then Return "لا يـمـكن إضـافة فـرع, يـوجد حـركـة لـهذا الحسـاب"
        End Using
        Return ""
    End Function

    ''' <summary>يحجز ترقيم الحسابات بقفل موحّد ينتهي مع المعاملة عند الالتزام أو التراجع.</summary>
    Friend Shared Sub AcquireNumberingLock(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        ' sp_getapplock with owner Transaction holds the named lock until commit or rollback, and
        ' waits at most 15000 ms for it.
        Using command As New SqlCommand(
            "DECLARE @Result int; EXEC @Result=sys.sp_getapplock @Resource=N'VelratoTreeNumbering',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; SELECT @Result;",
            connection, transaction)
            ' sp_getapplock returns a negative value when the lock is not granted (timeout,
            ' deadlock, cancel or error), which aborts the save.
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) < 0 Then
                Throw New InvalidOperationException("تعذر حجز ترقيم الحسابات؛ حاول مرة أخرى.")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' الرقم التالي مشتقاً من الحساب الرئيسي، متجاوزاً الأرقام المستعملة.
    ''' </summary>
    Friend Shared Function NextNumberFor(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                         ByVal parentID As Long, ByVal parentNum As String, ByVal numberingMode As Long) As SilaTreeNumbering.Result
        ' Delegates to SilaTreeNumbering with the same connection and transaction, so the
        ' computation sees rows inserted earlier in this batch.
        Return SilaTreeNumbering.ComputeNextFreeNumber(connection, transaction, parentID, parentNum)
    End Function

    ''' <summary>
    ''' Accepts only integer text under invariant culture and rejects zero; for example "12.5" fails
    ''' because NumberStyles.Integer permits no decimal point.
    ''' </summary>
    Friend Shared Function IsValidNumber(ByVal treeNum As String) As Boolean
        Dim value As Decimal
        Return Decimal.TryParse(treeNum, NumberStyles.Integer, CultureInfo.InvariantCulture, value) AndAlso value <> 0D
    End Function

    Friend Shared Function NumberExists(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                        ByVal treeNum As String) As Boolean
        ' Matches on both text and numeric value, so "0012" collides with an existing "12"; rows
        ' marked Del=1 are ignored.
        Using command As New SqlCommand(
            "SELECT TOP(1) TreeID FROM dbo.TblTree WHERE ISNULL(Del,0)<>1 AND (TreeNum=@Num OR TRY_CAST(TreeNum AS decimal(38,0))=@NumValue)",
            connection, transaction)
            command.Parameters.Add("@Num", SqlDbType.NVarChar, 4000).Value = treeNum
            ' Decimal.Parse throws on non-numeric text, so callers check the text first, as Save
            ' does through IsValidNumber and CanKeepNumber.
            command.Parameters.Add("@NumValue", SqlDbType.Decimal).Value = Decimal.Parse(treeNum, CultureInfo.InvariantCulture)
            command.Parameters("@NumValue").Precision = 38
            command.Parameters("@NumValue").Scale = 0
            Return command.ExecuteScalar() IsNot Nothing
        End Using
    End Function

    ''' <summary>
    ''' Column names are compared case-insensitively, matching how InsertAccountCore looks them up.
    ''' </summary>
    Friend Shared Function ExistingColumns(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using command As New SqlCommand("SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblTree')", connection, transaction)
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    result.Add(reader.GetString(0))
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' إدراج حساب جديد في TblTree بالأعمدة الموجودة فعلاً في الجدول.
    ''' يعيد TreeID الجديد.
    ''' </summary>
    Friend Shared Function InsertAccountCore(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                             ByVal columns As HashSet(Of String), ByVal parentID As Long, ByVal level As Long,
                                             ByVal number As SilaTreeNumbering.Result, ByVal treeName As String, ByVal treeType As String,
                                             ByVal sysCurrID As Long, ByVal saveUser As Long,
                                             ByVal row As SilaImportRow, ByVal costID As Long) As Long
        ' Row may be Nothing, in which case all text fields are empty and both balances are zero.
        Dim text = Function(ByVal field As String) If(row Is Nothing, "", row.GetText(field))
        Dim amount = Function(ByVal field As String) If(row Is Nothing, 0D, Math.Abs(row.GetDecimal(field, 0D)))
        Dim countryCode As String = text("ContCode")
        ' A blank country code is replaced with a fixed default before insert.
        If countryCode = "" Then countryCode = "+218"
        ' Each entry holds a column name, a parameter type and a value; entries whose column is
        ' absent from the table are skipped in the loop below.
        Dim values As New List(Of Tuple(Of String, SqlDbType, Object)) From {
            Tuple.Create("TreeParentID", SqlDbType.BigInt, CObj(parentID)),
            Tuple.Create("TreeLevel", SqlDbType.Int, CObj(CInt(level))),
            Tuple.Create("TreeNum", SqlDbType.NVarChar, CObj(number.TreeNum)),
            Tuple.Create("TreeNumDoted", SqlDbType.NVarChar, CObj(number.TreeNumDoted)),
            Tuple.Create("TreeName", SqlDbType.NVarChar, CObj(If(treeName, ""))),
            Tuple.Create("TreeType", SqlDbType.NVarChar, CObj(If(treeType, ""))),
            Tuple.Create("MelsavelFirstMa", SqlDbType.Decimal, CObj(amount("MelsavelFirstMa"))),
            Tuple.Create("MelsavelFirstDa", SqlDbType.Decimal, CObj(amount("MelsavelFirstDa"))),
            Tuple.Create("TreeNote", SqlDbType.NVarChar, CObj(text("TreeNote"))),
            Tuple.Create("ContCode", SqlDbType.NVarChar, CObj(countryCode)),
            Tuple.Create("MobileNo", SqlDbType.NVarChar, CObj(text("MobileNo"))),
            Tuple.Create("TreeAddress", SqlDbType.NVarChar, CObj(text("TreeAddress"))),
            Tuple.Create("TreeDetails", SqlDbType.NVarChar, CObj(text("TreeDetails"))),
            Tuple.Create("HideTree", SqlDbType.BigInt, CObj(0L)),
            Tuple.Create("TreeCurrID", SqlDbType.BigInt, CObj(sysCurrID)),
            Tuple.Create("TreeCostID", SqlDbType.BigInt, CObj(costID)),
            Tuple.Create("TreeGroup", SqlDbType.NVarChar, CObj(text("TreeGroup"))),
            Tuple.Create("IsMa", SqlDbType.BigInt, CObj(1L)),
            Tuple.Create("IsDa", SqlDbType.BigInt, CObj(1L)),
            Tuple.Create("SaveUser", SqlDbType.BigInt, CObj(saveUser)),
            Tuple.Create("Del", SqlDbType.Int, CObj(0))
        }

        Dim targetColumns As New List(Of String)()
        Dim sourceValues As New List(Of String)()
        Using command As New SqlCommand()
            command.Connection = connection
            command.Transaction = transaction
            For Each value In values
                ' Only columns confirmed in sys.columns go into the SQL text, and every value is
                ' passed as a parameter.
                If Not columns.Contains(value.Item1) Then Continue For
                targetColumns.Add(value.Item1)
                sourceValues.Add("@" & value.Item1)
                Dim parameter As SqlParameter = command.Parameters.Add("@" & value.Item1, value.Item2)
                ' Balances are sent with precision 18 and scale 3, so any finer fractions are
                ' rounded by the parameter.
                If value.Item2 = SqlDbType.Decimal Then
                    parameter.Precision = 18
                    parameter.Scale = 3
                End If
                parameter.Value = value.Item3
            Next

            ' Save date and time come from the server clock, not from the client machine.
            If columns.Contains("SaveDate") Then
                targetColumns.Add("SaveDate")
                sourceValues.Add("CONVERT(date,SYSDATETIME())")
            End If
            If columns.Contains("SaveTime") Then
                targetColumns.Add("SaveTime")
                sourceValues.Add("CONVERT(time(7),SYSDATETIME())")
            End If

            ' OUTPUT INTO a table variable followed by a SELECT returns the new identity from the
            ' INSERT itself, independent of any other statements in the session.
            command.CommandText = "DECLARE @Inserted TABLE(ID bigint); INSERT dbo.TblTree(" + String.Join(",", targetColumns.ToArray()) +
                                  ") OUTPUT INSERTED.TreeID INTO @Inserted VALUES(" + String.Join(",", sourceValues.ToArray()) + "); SELECT ID FROM @Inserted;"
            Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Returns the normalized names of non-deleted children of one parent, for the duplicate-name
    ''' warning in ResolveLookups.
    ''' </summary>
    Private Shared Function SiblingNames(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                         ByVal parentID As Long) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.Ordinal)
        ' ISNULL maps a NULL TreeParentID to 0, so parent id 0 collects the top-level accounts.
        Using command As New SqlCommand("SELECT TreeName FROM dbo.TblTree WHERE ISNULL(Del,0)<>1 AND ISNULL(TreeParentID,0)=@ParentID",
                                        connection, transaction)
            command.Parameters.Add("@ParentID", SqlDbType.BigInt).Value = parentID
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    If Not reader.IsDBNull(0) Then result.Add(SilaImportTextNormalizer.KeyOf(reader.GetString(0)))
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Loads every cost center once per lookup pass; a NULL name becomes an empty string.
    ''' </summary>
    Friend Shared Function LoadCostCenters(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction) As List(Of Tuple(Of Long, String))
        Dim result As New List(Of Tuple(Of Long, String))()
        ' No filter is applied, so every row of dbo.TblTreeCost is loaded.
        Using command As New SqlCommand("SELECT TreeCostID,ISNULL(TreeCostName,N'') FROM dbo.TblTreeCost", connection, transaction)
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    result.Add(Tuple.Create(Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture),
                                            Convert.ToString(reader.GetValue(1), CultureInfo.InvariantCulture)))
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Resolves cost-center text to an id, or to 0 when there is no match or more than one.
    ''' </summary>
    Friend Shared Function ResolveCostCenter(ByVal costCenters As List(Of Tuple(Of Long, String)), ByVal text As String) As Long
        Dim number As Long
        ' Numeric text wins when it matches an existing id; for example "5" resolves to center 5
        ' even if another center's name is "5".
        If VelratoImportValueParser.TryParseInteger(text, number) AndAlso costCenters.Any(Function(c) c.Item1 = number) Then Return number
        Dim byName As List(Of Tuple(Of Long, String)) = costCenters.Where(Function(c) String.Equals(
            SilaImportTextNormalizer.Clean(c.Item2), text, StringComparison.CurrentCultureIgnoreCase)).ToList()
        ' A name shared by two centers gives 0, which the caller treats like a missing center.
        Return If(byName.Count = 1, byName(0).Item1, 0)
    End Function
End Class
