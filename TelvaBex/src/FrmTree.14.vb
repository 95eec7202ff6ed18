' FrmTree's renumbering command renumbers a parent account's direct active children in one
' transaction, and the form keeps an account-class picker in step with the AccountClass text and
' manual flag. It also shows a store price command for the current account, and a small disposable
' type holds a chart print link with its data. The click handler checks rights, counts the
' children and validates them, asks for a start number, builds a range and gets confirmation
' before calling TryExecuteTreeRenumberUpdate, then reloads and refocuses the tree. The
' account-class handlers share the AccountClassSyncing flag so that writes made by code do not
' re-enter each other. The store button depends on a connection string captured when the form is
' shown.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True only after Commit; every other path rolls back and fills errorMessage. The
    ''' caller's expectedParentNumber and expectedChildCount come from earlier reads, and the
    ''' transaction checks them again. firstNumber and lastNumber bound the new numbers.
    ''' </summary>
    Private Shared Function TryExecuteTreeRenumberUpdate(connectionString As String, parentTreeId As Long, expectedParentNumber As String, firstNumber As Long, lastNumber As Long, expectedChildCount As Long, editUser As Long, editDate As DateTime, editTime As String, ByRef errorMessage As String, Optional applicationLockTimeoutMilliseconds As Integer = 5000) As Boolean
        errorMessage = ""
        If String.IsNullOrWhiteSpace(connectionString) Then
            errorMessage = "لا يمكن الاتصال بقاعدة البيانات لإعادة الترقيم."
            Return False
        ElseIf parentTreeId = 0 OrElse expectedChildCount <= 0 OrElse expectedChildCount > 2147483647L Then
            errorMessage = "عدد الحسابات المطلوب إعادة ترقيمها غير مدعوم."
            Return False
        End If

        ' A negative timeout falls back to 5000 ms, so the lock wait can never become unlimited. A
        ' value of 0 makes sp_getapplock give up at once if the lock is held.
        If applicationLockTimeoutMilliseconds < 0 Then
            applicationLockTimeoutMilliseconds = 5000
        End If

        Dim transaction As SqlTransaction = Nothing
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' Serializable isolation keeps the HOLDLOCK range locks taken below until commit,
                ' so no other session can insert or move rows into the checked range in between.
                transaction = connection.BeginTransaction(IsolationLevel.Serializable)

                ' The lock is owned by the transaction, so Commit or Rollback releases it. The
                ' resource name is fixed, so only one renumbering runs at a time for all parents.
                ' A negative result is a failure, and -1 means the timeout expired while another
                ' session held the lock.
                Using lockCommand As New SqlCommand("DECLARE @LockResult int; EXEC @LockResult=sys.sp_getapplock @Resource=N'TelvaBex:TblTree:Renumber', @LockMode='Exclusive', @LockOwner='Transaction', @LockTimeout=@LockTimeout; SELECT @LockResult;", connection, transaction)
                    lockCommand.Parameters.Add("@LockTimeout", SqlDbType.Int).Value = applicationLockTimeoutMilliseconds
                    Dim lockResult As Integer = Convert.ToInt32(lockCommand.ExecuteScalar())
                    If lockResult < 0 Then
                        transaction.Rollback()
                        If lockResult = -1 Then
                            errorMessage = "يتعذر إعادة الترقيم لأن عملية إعادة ترقيم أخرى قيد التنفيذ. الرجاء المحاولة لاحقاً."
                        Else
                            errorMessage = "تعذر حجز قفل إعادة ترقيم الحسابات."
                        End If
                        Return False
                    End If
                End Using

                Dim parentNumber As String = ""
                ' Re-reads the parent's number under update locks. A missing or deleted parent
                ' leaves parentNumber empty, and TryValidateTreeRenumberParent then judges it
                ' against the number the form showed.
                Using parentCommand As New SqlCommand("SELECT TreeNum FROM dbo.TblTree WITH (UPDLOCK, HOLDLOCK) WHERE TreeID=@TreeParentID AND ISNULL(Del,0)<>1", connection, transaction)
                    parentCommand.Parameters.Add("@TreeParentID", SqlDbType.BigInt).Value = parentTreeId
                    Dim parentValue As Object = parentCommand.ExecuteScalar()
                    If parentValue IsNot Nothing AndAlso parentValue IsNot DBNull.Value Then
                        parentNumber = Convert.ToString(parentValue)
                    End If
                End Using

                If Not TryValidateTreeRenumberParent(expectedParentNumber, parentNumber, errorMessage) Then
                    transaction.Rollback()
                    Return False
                End If

                ' Counts active rows outside this parent whose numeric TreeNum falls in the target
                ' range. Any such row aborts the run, so the renumbering cannot collide with
                ' another branch. Rows with a null parent count as outside through ISNULL, and
                ' non-numeric TreeNum values give NULL and are ignored.
                Using conflictCommand As New SqlCommand("SELECT COUNT_BIG(*) FROM dbo.TblTree WITH (UPDLOCK, HOLDLOCK) WHERE ISNULL(Del,0)<>1 AND ISNULL(TreeParentID,0)<>@TreeParentID AND TRY_CONVERT(bigint, TreeNum) BETWEEN @FirstNumber AND @LastNumber", connection, transaction)
                    conflictCommand.Parameters.Add("@TreeParentID", SqlDbType.BigInt).Value = parentTreeId
                    conflictCommand.Parameters.Add("@FirstNumber", SqlDbType.BigInt).Value = firstNumber
                    conflictCommand.Parameters.Add("@LastNumber", SqlDbType.BigInt).Value = lastNumber
                    If Convert.ToInt64(conflictCommand.ExecuteScalar()) <> 0L Then
                        transaction.Rollback()
                        errorMessage = "يوجد حساب نشط خارج الحسابات المستهدفة ضمن نطاق الترقيم المطلوب."
                        Return False
                    End If
                End Using

                ' Ranks the children by numeric TreeNum, then TreeID, and gives them firstNumber +
                ' rank - 1. For example, with parent "10", children "100005", "100001" and
                ' "100003", and first 100001, they become 100002, 100001 and 100003 respectively
                ' (by rank). TreeNumDoted drops as many leading characters as the parent number
                ' has, so 100002 becomes "10-0002".
                Using updateCommand As New SqlCommand(";WITH Target AS ( SELECT TreeID, ROW_NUMBER() OVER (ORDER BY TRY_CONVERT(bigint, TreeNum), TreeID) AS RowNumber FROM dbo.TblTree WITH (UPDLOCK, HOLDLOCK) WHERE TreeParentID=@TreeParentID AND ISNULL(Del,0)<>1 AND TRY_CONVERT(bigint, TreeNum) IS NOT NULL), Numbered AS ( SELECT TreeID, @FirstNumber + RowNumber - 1 AS NewTreeNum FROM Target) UPDATE target SET TreeNum=CONVERT(nvarchar(30), numbered.NewTreeNum), TreeNumDoted=@TreeParentNum + N'-' + SUBSTRING(CONVERT(nvarchar(30), numbered.NewTreeNum), LEN(@TreeParentNum)+1, 30), EditUser=@EditUser, EditDate=@EditDate, EditTime=@EditTime FROM dbo.TblTree AS target INNER JOIN Numbered AS numbered ON numbered.TreeID=target.TreeID;", connection, transaction)
                    updateCommand.Parameters.Add("@TreeParentID", SqlDbType.BigInt).Value = parentTreeId
                    updateCommand.Parameters.Add("@FirstNumber", SqlDbType.BigInt).Value = firstNumber
                    updateCommand.Parameters.Add("@TreeParentNum", SqlDbType.NVarChar, 30).Value = parentNumber.Trim()
                    updateCommand.Parameters.Add("@EditUser", SqlDbType.BigInt).Value = editUser
                    updateCommand.Parameters.Add("@EditDate", SqlDbType.Date).Value = editDate.Date
                    updateCommand.Parameters.Add("@EditTime", SqlDbType.NVarChar, 8).Value = editTime
                    ' The update skips children whose TreeNum is not numeric. A mismatch with the
                    ' caller's count therefore means children were added, removed or changed since
                    ' the count, and the whole update is undone.
                    If updateCommand.ExecuteNonQuery() <> expectedChildCount Then
                        transaction.Rollback()
                        errorMessage = "تغيرت الحسابات الفرعية أثناء إعادة الترقيم؛ لم يتم حفظ أي تعديل."
                        Return False
                    End If
                End Using

                transaction.Commit()
                Return True
            End Using
        Catch ex As Exception
            If transaction IsNot Nothing Then
                Try
                    If transaction.Connection IsNot Nothing Then
                        transaction.Rollback()
                    End If
                Catch rollbackEx As Exception
                End Try
            End If
            ' SQL Server error 1205 means this session was chosen as a deadlock victim. It gets a
            ' retry message instead of the raw text.
            If TypeOf ex Is SqlException AndAlso DirectCast(ex, SqlException).Number = 1205 Then
                errorMessage = "حدث تعارض معاملة أثناء إعادة الترقيم. الرجاء المحاولة مرة أخرى."
            Else
                errorMessage = "تعذر تنفيذ معاملة إعادة الترقيم: " & ex.Message
            End If
            Return False
        Finally
            If transaction IsNot Nothing Then
                Try
                    transaction.Dispose()
                Catch disposeEx As Exception
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Drives the whole renumbering flow. Any early Return leaves the database untouched.
    ''' </summary>
    Private Sub BtnRenumberTreeChildren_Click(sender As Object, e As EventArgs) Handles BtnRenumberTreeChildren.Click
        ' Rights are enforced only when a user row is loaded. With no row, the check is skipped.
        If Not IsNothing(TelvaBexModule.UserDr) AndAlso TelvaBexModule.UserDr("ChEditHaraka") = 0 Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Dim parentId As Object = TelvaBexModule.OBJ.ToDec(TreeParentID.Text, Nothing)
        Dim parentNumber As String = TreeParentNum.Text.Trim()
        Dim parentName As String = TreeParentName.Text.Trim()
        If parentId = 0 OrElse parentNumber = "" Then
            XtraMessageBox.Show("الرجاء تحديد الحساب الرئيسي أولاً.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' The count and the update each open their own connection from this string, so both depend
        ' on it being present.
        If TelvaBexModule.OBJ Is Nothing OrElse TelvaBexModule.OBJ.SQLconn Is Nothing OrElse String.IsNullOrWhiteSpace(TelvaBexModule.OBJ.SQLconn.ConnectionString) Then
            XtraMessageBox.Show("لا يمكن الاتصال بقاعدة البيانات لإعادة الترقيم.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Dim childCount As Long, invalidCount As Long
        Dim defaultStart As String, startText As String
        Dim firstNumber As Long, lastNumber As Long
        Dim rangeError As String, updateError As String
        Dim currentTreeId As Object

        Try
            Using connection As New SqlConnection(TelvaBexModule.OBJ.SQLconn.ConnectionString)
                connection.Open()
                ' Returns the number of active children, and how many of them have a TreeNum that
                ' cannot convert to bigint. COALESCE turns the second column into 0 when there are
                ' no children.
                Using countCommand As New SqlCommand("SELECT COUNT_BIG(*), COALESCE(SUM(CASE WHEN TRY_CONVERT(bigint, TreeNum) IS NULL THEN CAST(1 AS bigint) ELSE CAST(0 AS bigint) END),0) FROM dbo.TblTree WHERE TreeParentID=@TreeParentID AND ISNULL(Del,0)<>1", connection)
                    countCommand.Parameters.Add("@TreeParentID", SqlDbType.BigInt).Value = parentId
                    Using reader As SqlDataReader = countCommand.ExecuteReader()
                        ' If no row is read, both counts stay 0 and the "nothing to renumber"
                        ' message follows.
                        If reader.Read() Then
                            childCount = reader.GetInt64(0)
                            invalidCount = Convert.ToInt64(reader.GetValue(1))
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر قراءة الحسابات الفرعية.", ex, "FrmTree.BtnRenumberTreeChildren_Click", Me, "تعذر قراءة الحسابات الفرعية." & vbCrLf & ex.Message, MessageBoxIcon.Hand, "")
            Return
        End Try

        If childCount = 0 Then
            XtraMessageBox.Show("لا توجد حسابات فرعية نشطة لإعادة ترقيمها.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Return
        End If

        ' The count is narrowed with CInt before TryBuildTreeRenumberRange, so anything above
        ' Int32.MaxValue would overflow there.
        If childCount > 2147483647L Then
            XtraMessageBox.Show("عدد الحسابات الفرعية أكبر من النطاق المدعوم لإعادة الترقيم.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' Non-numeric children fall outside the update's ordering and row count, so renumbering
        ' would always fail the count check. It is refused up front instead.
        If invalidCount <> 0 Then
            XtraMessageBox.Show("تعذر إعادة الترقيم لأن أحد الحسابات الفرعية يحمل رقماً غير صالح للترتيب الرقمي.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' The suggested start appends "0001" to the parent number, so parent "12" suggests
        ' "120001".
        defaultStart = parentNumber & "0001"
        startText = XtraInputBox.Show("أدخل رقم بداية الترقيم للحسابات الفرعية المباشرة.", "إعادة ترقيم حسابات الحساب الرئيسي", defaultStart)
        ' A Nothing result from the input box ends the handler without any message.
        If startText IsNot Nothing Then
            rangeError = ""
            ' On success this fills firstNumber and lastNumber, which the confirmation shows as
            ' the range. Otherwise rangeError explains why the typed start was rejected.
            If Not TryBuildTreeRenumberRange(parentNumber, Convert.ToString(startText).Trim(), CInt(childCount), firstNumber, lastNumber, rangeError) Then
                XtraMessageBox.Show(rangeError, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return
            End If

            If XtraMessageBox.Show("سيتم إعادة ترقيم حسابات الحساب الرئيسي [ " & parentNumber & " - " & parentName & " ]." & vbCrLf & "عدد الحسابات: " & childCount & vbCrLf & "النطاق: " & firstNumber.ToString() & " إلى " & lastNumber.ToString() & vbCrLf & "هل تريد المتابعة؟", "تأكيد إعادة الترقيم", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                updateError = ""
                ' One captured instant supplies both the date and the HH:mm:ss text, so EditDate
                ' and EditTime always agree.
                Dim editStamp As DateTime = Now
                ' parentNumber is the value shown on the form. If another session renumbered the
                ' parent meanwhile, the transaction's parent check catches it.
                If Not TryExecuteTreeRenumberUpdate(TelvaBexModule.OBJ.SQLconn.ConnectionString, CLng(parentId), parentNumber, firstNumber, lastNumber, childCount, CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing)), editStamp.Date, editStamp.ToString("HH:mm:ss"), updateError, 5000) Then
                    XtraMessageBox.Show("لم تتم إعادة ترقيم الحسابات." & vbCrLf & updateError, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    Return
                End If

                ' Renumbering changes TreeNum but not TreeID, so the ID read here still finds the
                ' same account after FillTree rebuilds the list.
                currentTreeId = TelvaBexModule.OBJ.ToDec(TreeID.Text, Nothing)
                FillTree("")
                If currentTreeId <> 0 Then
                    ' Reloads the current record so the form shows its new number. An empty ERR
                    ' string means success; otherwise the user is told the renumbering was saved
                    ' but the reload failed.
                    TelvaBexModule.ERR = TelvaBexModule.OBJ.GetDataRowByQuery("SELECT * FROM TblTree WHERE TreeID=" & currentTreeId, Me)
                    If TelvaBexModule.ERR <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "تمت إعادة الترقيم، لكن تعذر إعادة تحميل الحساب الحالي." & vbCrLf & TelvaBexModule.ERR.Trim(), "FrmTree.BtnRenumberTreeChildren_Click", Me, MessageBoxIcon.Exclamation)
                    Else
                        Dim node As TreeListNode = TreeList1.FindNodeByFieldValue("TreeID", currentTreeId)
                        If node IsNot Nothing Then
                            TreeList1.FocusedNode = node
                            TreeList1.MakeNodeVisible(node)
                        End If
                        ' The dependent controls are refreshed only after a successful reload,
                        ' because they read the reloaded record.
                        UpdateFixedAssetTreeButtonState()
                        UpdateShiftSettlementControls()
                    End If
                End If

                ' History is written once the update has committed, even if the reload above
                ' failed.
                TelvaBexModule.SetUserHistory(0, 0, "إعادة ترقيم حسابات", "إعادة ترقيم حسابات الحساب الرئيسي [ " & parentNumber & " - " & parentName & " ]، العدد: " & childCount & "، النطاق: " & firstNumber & " إلى " & lastNumber & "، عند الساعة: " & Now & " ")
                XtraMessageBox.Show("تمت إعادة ترقيم " & childCount & " حساباً بنجاح.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any error while checking the schema is treated as not ready, which hides the label, the
    ''' picker and the state label. The first item, with an empty value, stands for automatic
    ''' classification. The fill runs under the syncing flag so the picker's change handler ignores
    ''' it.
    ''' </summary>
    Private Sub InitializeAccountClassPicker()
        Try
            AccountClassReady = SilaAccountClassService.SchemaReady(VelratoFinancialStatementsSchemaService.ResolveConnectionString(""))
        Catch ex As Exception
            AccountClassReady = False
        End Try

        LblAccountClass.Visible = AccountClassReady
        AccountClassPicker.Visible = AccountClassReady
        LblAccountClassState.Visible = AccountClassReady
        If AccountClassReady Then
            AccountClassSyncing = True
            Try
                AccountClassPicker.Properties.Items.Clear()
                AccountClassPicker.Properties.Items.Add(New ImageComboBoxItem("تلقائي من الدليل", "", -1))
                For Each code As String In VelratoAccountClassifier.Codes
                    AccountClassPicker.Properties.Items.Add(New ImageComboBoxItem(VelratoAccountClassifier.Caption(code), code, -1))
                Next
            Finally
                AccountClassSyncing = False
            End Try
            RefreshAccountClassPicker()
        End If
    End Sub

    ''' <summary>
    ''' This single handler serves parent, class-text and manual-flag changes. It stays idle during
    ''' code-driven writes, because the picker handler itself sets AccountClass.Text and
    ''' AccountClassManual.
    ''' </summary>
    Private Sub AccountClassFieldsChanged(sender As Object, e As EventArgs) Handles TreeParentID.TextChanged, AccountClass.TextChanged, AccountClassManual.CheckedChanged
        If Not AccountClassSyncing Then
            RefreshAccountClassPicker()
        End If
    End Sub

    ''' <summary>
    ''' Pushes the normalized stored class into the picker. A stored class only changes the state
    ''' label, which says whether it is manual or saved from automatic distribution. With no stored
    ''' class, it resolves one for display without saving it.
    ''' </summary>
    Private Sub RefreshAccountClassPicker()
        If AccountClassReady Then
            Dim classCode As String = VelratoAccountClassifier.Normalize(AccountClass.Text)
            AccountClassSyncing = True
            Try
                AccountClassPicker.EditValue = classCode
            Finally
                AccountClassSyncing = False
            End Try

            If classCode.Length > 0 Then
                LblAccountClassState.Text = If(AccountClassManual.Checked, "(اختيار يدوي، لا يغيّره التوزيع الآلي)", "(محفوظ من التوزيع الآلي)")
                Return
            End If

            Dim resolvedClass As String = ""
            Try
                ' A positive TreeID is used first; a new record falls back to its parent. For
                ' example, with TreeID 0 and TreeParentID 12, the class is resolved for 12.
                Dim treeKey As Long = If(TelvaBexModule.OBJ.ToDec(TreeID.Text, Nothing) > 0, CLng(TelvaBexModule.OBJ.ToDec(TreeID.Text, Nothing)), CLng(TelvaBexModule.OBJ.ToDec(TreeParentID.Text, Nothing)))
                If treeKey > 0 Then
                    resolvedClass = SilaAccountClassService.ResolveClass(treeKey)
                End If
            Catch ex As Exception
                ' A failed lookup is shown the same way as having no class.
                resolvedClass = ""
            End Try
            LblAccountClassState.Text = If(resolvedClass.Length > 0, "(آلي: " & VelratoAccountClassifier.Caption(resolvedClass) & ")", "(بلا تصنيف بعد)")
        End If
    End Sub

    ''' <summary>
    ''' A non-empty pick stores the code and marks it manual. Picking the automatic item stores an
    ''' empty class and clears the manual flag. The refresh afterward updates the state label.
    ''' </summary>
    Private Sub AccountClassPicker_EditValueChanged(sender As Object, e As EventArgs) Handles AccountClassPicker.EditValueChanged
        If Not AccountClassSyncing AndAlso AccountClassReady Then
            Dim classCode As String = VelratoAccountClassifier.Normalize(Convert.ToString(AccountClassPicker.EditValue))
            AccountClassSyncing = True
            Try
                AccountClass.Text = classCode
                AccountClassManual.Checked = classCode.Length > 0
            Finally
                AccountClassSyncing = False
            End Try
            RefreshAccountClassPicker()
        End If
    End Sub

    ''' <summary>
    ''' The connection string is captured only if the store is available when the form is shown.
    ''' Until then, the button stays hidden.
    ''' </summary>
    Private Sub StoreAccountShown(sender As Object, e As EventArgs) Handles Me.Shown
        If VelratoStoreAvailability.IsAvailable Then
            storeAccountConnection = TelvaBexModule.OBJ.SQLconn.ConnectionString
            RefreshStoreAccountCommand()
        End If
    End Sub

    Private Sub StoreAccountContextChanged(sender As Object, e As EventArgs) Handles Me.Activated, TreeID.TextChanged
        RefreshStoreAccountCommand()
    End Sub

    ''' <summary>
    ''' The button is hidden first, then shown only when the store is available, the captured
    ''' connection still matches the current one, and the repository allows price editing for this
    ''' account. Changing database therefore hides it.
    ''' </summary>
    Private Sub RefreshStoreAccountCommand()
        If BtnStorePrice IsNot Nothing Then
            BtnStorePrice.Visible = False
            If VelratoStoreAvailability.IsAvailable AndAlso Not String.IsNullOrEmpty(storeAccountConnection) AndAlso storeAccountConnection = TelvaBexModule.OBJ.SQLconn.ConnectionString Then
                Try
                    BtnStorePrice.Visible = SilaStoreDesktop.Repository().CanEditAccountPrice(CLng(TelvaBexModule.OBJ.ToDec(TreeID.Text, Nothing)))
                Catch ex As Exception
                    ' Errors leave the button hidden and are only traced.
                    Trace.TraceWarning("Store account command unavailable: " & ex.Message)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Eligibility is checked again at click time so that a button left visible from an older state
    ''' cannot open the price dialog for an account that is no longer eligible.
    ''' </summary>
    Private Sub StoreAccountPriceClick(sender As Object, e As EventArgs) Handles BtnStorePrice.Click
        RefreshStoreAccountCommand()
        If BtnStorePrice.Visible Then
            SilaStoreDesktop.TryAction(Sub()
                                           SilaStoreDesktop.AccountPrice(Me, SilaStoreDesktop.Repository(), CLng(TelvaBexModule.OBJ.ToDec(TreeID.Text, Nothing)))
                                       End Sub)
        End If
    End Sub

    ''' <summary>
    ''' Bundles a print link with the data behind a chart printout. Dispose releases the link, its
    ''' printing system and SnapshotRows, but leaves SourceRows undisposed.
    ''' </summary>
    Friend NotInheritable Class ChartScopedPrintDocument
        Implements IDisposable

        Public ReadOnly Link As DevExpress.XtraPrinting.LinkBase
        Public ReadOnly Title As String
        Public ReadOnly BalanceIncluded As Boolean
        Friend ReadOnly Identity As String
        Friend ReadOnly Version As Long
        Friend ReadOnly SourceRows As DataTable
        Friend ReadOnly SnapshotRows As DataTable
        Friend ReadOnly Proof As SilaScopedAccountBalanceRequest

        Friend Sub New(value As DevExpress.XtraPrinting.LinkBase, titleValue As String, included As Boolean, identityValue As String, versionValue As Long, sourceValue As DataTable, snapshotValue As DataTable, proofValue As SilaScopedAccountBalanceRequest)
            Link = value
            Title = titleValue
            BalanceIncluded = included
            Identity = identityValue
            Version = versionValue
            SourceRows = sourceValue
            SnapshotRows = snapshotValue
            Proof = proofValue
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The printing system is read before the link is disposed, while it is still reachable
            ' through the link.
            Dim printingSystem As DevExpress.XtraPrinting.PrintingSystemBase = Link.PrintingSystemBase
            Link.Dispose()
            If printingSystem IsNot Nothing Then
                printingSystem.Dispose()
            End If
            SnapshotRows.Dispose()
        End Sub
    End Class
End Class
