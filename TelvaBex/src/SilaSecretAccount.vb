' Stores a secrecy level for each account in the DocumentClassification column of dbo.TblTree and
' links it to an account card form. Attach keeps a CardState for each form. It loads the stored
' level into the classification editor and records the user's committed choice without writing it.
' Once the host has saved the account and has its ID, it calls AfterCardSaved, which writes the
' choice through SaveAccountLevel. If an existing account's level went up, it then counts older
' linked documents and, on confirmation, raises each one through SilaDocumentClassificationChange.
' The SQL checks for tables and columns first, so it also works on databases that lack them.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports System.Reflection
Public NotInheritable Class SilaSecretAccount

    ''' <summary>
    ''' Yes/no prompt that AfterCardSaved shows before raising older documents; the next constant is
    ''' its caption.
    ''' </summary>
    Public Const RaiseQuestion As String = "هل ترفع المستندات السابقة لهذا الحساب أيضًا؟"
    Public Const SecretAccountTitle As String = "حساب سري"
    ''' <summary>
    ''' When set, this replaces the message box in AfterCardSaved: it gets the owner form and
    ''' returns True to go ahead with raising older documents.
    ''' </summary>
    Friend Shared AskRaiseOlder As Func(Of IWin32Window, Boolean) = Nothing

    Private Shared ReadOnly OlderSql() As String =
        {"invoice|IF OBJECT_ID(N'dbo.TblFatora',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatora',N'DocumentClassification') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatora',N'TreeID_2') IS NOT NULL SELECT FatoraID,DocumentType FROM dbo.TblFatora WHERE (TreeID=@t OR TreeID_2=@t) AND ISNULL(Del,0)<>1 AND ISNULL(DocumentClassification,0)<@l",
         "receipt|IF OBJECT_ID(N'dbo.TblEsal',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblEsal',N'DocumentClassification') IS NOT NULL SELECT EsalID,DocumentType FROM dbo.TblEsal WHERE (TreeID_ma=@t OR TreeID_da=@t OR TreeID_Customer=@t) AND ISNULL(Del,0)<>1 AND ISNULL(DocumentClassification,0)<@l",
         "financialtxn|IF OBJECT_ID(N'dbo.TblFinancialTxn',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFinancialTxn',N'DocumentClassification') IS NOT NULL SELECT FinancialTxnID,DocumentType FROM dbo.TblFinancialTxn WHERE HeaderTreeID=@t AND ISNULL(Del,0)<>1 AND ISNULL(DocumentClassification,0)<@l",
         "workorder|IF OBJECT_ID(N'dbo.TblGarmetraAmal',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblGarmetraAmal',N'DocumentClassification') IS NOT NULL SELECT GarmetraAmalID,DocumentType FROM dbo.TblGarmetraAmal WHERE TreeID=@t AND ISNULL(Del,0)<>1 AND ISNULL(DocumentClassification,0)<@l",
         "journal|IF OBJECT_ID(N'dbo.TblQaidNo',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblQaidNo',N'DocumentClassification') IS NOT NULL SELECT n.QaidID,CAST(0 AS bigint) FROM dbo.TblQaidNo n WHERE ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentClassification,0)<@l AND n.QaidID>0 AND EXISTS(SELECT 1 FROM dbo.TblQaid q WHERE q.QaidID=n.QaidID AND q.TreeID=@t AND ISNULL(q.Del,0)<>1)"}

    ''' <summary>
    ''' Private so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Normal for a non-positive ID, a blank connection string, a missing column or row, a
    ''' NULL value, or any error other than out-of-memory, so callers never get an exception.
    ''' </summary>
    Public Shared Function ReadAccountLevel(connectionString As String, treeId As Long) As SilaDocumentClassificationLevel
        If treeId <= 0 OrElse String.IsNullOrWhiteSpace(connectionString) Then Return SilaDocumentClassificationLevel.Normal
        Try
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                ' The inner SELECT goes through sp_executesql so it is only compiled when the
                ' column exists; naming the column directly would fail when the batch compiles on
                ' a schema without it.
                Using cmd As New SqlCommand(
                    "IF COL_LENGTH(N'dbo.TblTree',N'DocumentClassification') IS NULL " &
                    "SELECT CAST(0 AS int) ELSE EXEC sys.sp_executesql N'SELECT CAST(ISNULL(DocumentClassification,0) AS int) FROM dbo.TblTree WHERE TreeID=@t',N'@t bigint',@t=@t", conn)
                    cmd.Parameters.Add("@t", SqlDbType.BigInt).Value = treeId
                    Dim scalar = cmd.ExecuteScalar()
                    Return If(scalar Is Nothing OrElse scalar Is DBNull.Value, SilaDocumentClassificationLevel.Normal, SilaDocumentClassification.Parse(scalar))
                End Using
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return SilaDocumentClassificationLevel.Normal
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string on success, or the user message to show.
    ''' </summary>
    Public Shared Function SaveAccountLevel(connectionString As String, treeId As Long, level As SilaDocumentClassificationLevel, clearance As SilaDocumentClassificationLevel) As String
        If treeId <= 0 Then Return "احفظ الحساب أولًا."
        Call SilaDocumentClassification.Parse(CInt(level))
        ' A user cannot assign a level above their own clearance.
        If level > clearance Then Return "لا تملك صلاحية هذه الدرجة من السرية."
        Try
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                ' The THROW for a missing column reaches the SqlException handler. The UPDATE only
                ' touches a row whose current level is at most @c, so an account already above the
                ' user's clearance stays as it is.
                Using cmd As New SqlCommand(
                    "IF COL_LENGTH(N'dbo.TblTree',N'DocumentClassification') IS NULL THROW 51000,N'SILA_SECRET_ACCOUNT_COLUMN',1; " &
                    "EXEC sys.sp_executesql N'UPDATE dbo.TblTree SET DocumentClassification=@l WHERE TreeID=@t AND ISNULL(DocumentClassification,0)<=@c; SELECT @@ROWCOUNT',N'@l tinyint,@t bigint,@c tinyint',@l=@l,@t=@t,@c=@c", conn)
                    cmd.Parameters.Add("@l", SqlDbType.TinyInt).Value = CByte(level)
                    cmd.Parameters.Add("@t", SqlDbType.BigInt).Value = treeId
                    cmd.Parameters.Add("@c", SqlDbType.TinyInt).Value = CByte(clearance)
                    ' @@ROWCOUNT is 0 when the account row is missing or its level exceeds the
                    ' clearance. For example, stored level 3 with clearance 2 updates 0 rows and
                    ' gives the permission message.
                    If Convert.ToInt32(cmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) <> 1 Then Return "لا تملك صلاحية تغيير درجة هذا الحساب."
                End Using
            End Using
            Return ""
        Catch ex As SqlException
            Return "لم تُحفظ درجة الحساب. أعد المحاولة."
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return "لم تُحفظ درجة الحساب. أعد المحاولة."
        End Try
    End Function

    ''' <summary>
    ''' Counts the document kinds that have at least one older document below the level, not the
    ''' documents themselves. Each query becomes TOP(1) and adds at most 1, so the result is 0 to 5.
    ''' Any failure returns 0, which AfterCardSaved treats as nothing to raise.
    ''' </summary>
    Public Shared Function CountOlderDocuments(connectionString As String, treeId As Long, level As SilaDocumentClassificationLevel) As Integer
        Dim total As Integer = 0
        Try
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                For Each Spec In OlderSql
                    ' Replace also adds TOP(1) to the EXISTS subquery of the journal query, which
                    ' leaves its result unchanged.
                    Using cmd As New SqlCommand(Spec.Substring(Spec.IndexOf("|"c) + 1).Replace("SELECT ", "SELECT TOP(1) "), conn)
                        cmd.Parameters.Add("@t", SqlDbType.BigInt).Value = treeId
                        cmd.Parameters.Add("@l", SqlDbType.TinyInt).Value = CByte(level)
                        Using reader = cmd.ExecuteReader()
                            If reader.Read() Then total += 1
                        End Using
                    End Using
                Next
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return 0
        End Try
        Return total
    End Function

    ''' <summary>
    ''' For each kind, all matching IDs are read and the connection is closed before any change
    ''' runs, so no reader stays open during the updates. Query errors are not caught here; a failed
    ''' change only counts as skipped.
    ''' </summary>
    Public Shared Function RaiseOlderDocuments(connectionString As String, actor As Long, clearance As SilaDocumentClassificationLevel, treeId As Long, level As SilaDocumentClassificationLevel, Optional computerName As String = "") As RaiseResult
        Dim outcome As New RaiseResult()
        ' A non-positive ID or level 0 returns an outcome with every count at zero.
        If treeId <= 0 OrElse CByte(level) = 0 Then Return outcome

        For Each Spec In OlderSql
            Dim tag = Spec.Substring(0, Spec.IndexOf("|"c))
            Dim sql = Spec.Substring(Spec.IndexOf("|"c) + 1)

            ' Each item is {document ID, DocumentType}, with a NULL type read as 0.
            Dim batch As New List(Of Long())
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                Using cmd As New SqlCommand(sql, conn)
                    ' Allows 120 seconds, since a query may scan a whole document table.
                    cmd.CommandTimeout = 120
                    cmd.Parameters.Add("@t", SqlDbType.BigInt).Value = treeId
                    cmd.Parameters.Add("@l", SqlDbType.TinyInt).Value = CByte(level)
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            batch.Add(New Long() {Convert.ToInt64(reader.GetValue(0), Globalization.CultureInfo.InvariantCulture), Convert.ToInt64(If(reader.IsDBNull(1), CObj(0L), reader.GetValue(1)), Globalization.CultureInfo.InvariantCulture)})
                        End While
                    End Using
                End Using
            End Using

            For Each Pair In batch
                outcome.Total += 1
                Dim result = SilaDocumentClassificationChange.Execute(connectionString, actor, clearance, New VelratoDocumentClassificationIdentity(tag, Pair(0), Pair(1)), level, computerName)
                If result.Ok Then
                    outcome.Raised += 1
                Else
                    outcome.Skipped += 1
                    ' Only the first failure message is kept, so the note stays short.
                    If outcome.Note = "" Then outcome.Note = result.Message
                End If
            Next
        Next
        Return outcome
    End Function

    ''' <summary>
    ''' Counts returned by RaiseOlderDocuments; Total always equals Raised plus Skipped.
    ''' </summary>
    Public NotInheritable Class RaiseResult
        Public Total As Integer
        Public Raised As Integer
        Public Skipped As Integer
        Public Note As String = ""
    End Class

    ''' <summary>
    ''' Returns an empty string when OBJ or its connection is missing or reading it throws;
    ''' ReadAccountLevel then gives Normal.
    ''' </summary>
    Private Shared Function ConnectionText() As String
        Try
            If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then Return If(OBJ.SQLconn.ConnectionString, "")
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The current user's numeric ID, or 0 when the value is not an integer or reading it fails.
    ''' </summary>
    Private Shared Function CurrentActor() As Long
        Try
            Dim value As Long
            If Long.TryParse(Convert.ToString(SilaExecutionUserContext.Current.User, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, value) Then Return value
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' A positive integer from the box text, otherwise 0, so a blank box for an unsaved account
    ''' reads as 0.
    ''' </summary>
    Private Shared Function CardId(box As Control) As Long
        If box Is Nothing Then Return 0
        Dim value As Long
        If Long.TryParse((If(box.Text, "")).Trim(), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, value) AndAlso value > 0 Then Return value
        Return 0
    End Function

    ''' <summary>
    ''' An empty string means editing is allowed; otherwise it is the message the editor shows. The
    ''' checks run in order: permission to change, a branch database with a seeded account, then a
    ''' loaded level above the user's clearance.
    ''' </summary>
    Private Shared Function ReasonFor(state As CardState) As String
        If Not SilaDocumentClassificationChange.CanChange() Then Return "لا تملك صلاحية تغيير درجة السرية."
        Dim id = CardId(state.TreeIdBox)
        If id > 0 Then
            Try
                If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.IsSeededCard(SilaBranchCard.Account, id) Then Return "تغيير سرية حساب وصل الشركة يكون مع الاتصال بالشركة."
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            End Try
        End If
        If CByte(state.Loaded) > CByte(SilaDocumentClassification.CurrentClearance()) Then Return "لا تملك صلاحية هذه الدرجة من السرية."
        Return ""
    End Function

    ''' <summary>
    ''' Loaded is the level read at the last load, ExistedAtLoad records whether the box held an ID
    ''' then, and Chosen is the committed but unsaved choice (Nothing means none).
    ''' </summary>
    Private NotInheritable Class CardState
        Public Loaded As SilaDocumentClassificationLevel
        Public ExistedAtLoad As Boolean
        Public Chosen As SilaDocumentClassificationLevel?
        Public Editor As VelratoDocumentClassificationEditor
        Public TreeIdBox As Control
    End Class

    ''' <summary>
    ''' The weak table drops an entry when its form is collected, so forms never need to be removed.
    ''' </summary>
    Private Shared ReadOnly Cards As New System.Runtime.CompilerServices.ConditionalWeakTable(Of Form, CardState)

    ''' <summary>
    ''' Throws when any argument is Nothing. Attaching the same form again replaces its state.
    ''' </summary>
    Public Shared Sub Attach(owner As Form, editor As VelratoDocumentClassificationEditor, treeIdBox As Control)
        Dim ow = owner
        Dim ed = editor
        Dim tb = treeIdBox
        If ow Is Nothing OrElse ed Is Nothing OrElse tb Is Nothing Then Throw New ArgumentNullException
        Dim state As New CardState() With {.Editor = ed, .TreeIdBox = tb}
        Cards.Remove(ow)
        Cards.Add(ow, state)
        ' With labels disabled, the editor gets Normal clearance, no reason and no editing;
        ' otherwise editing depends on ReasonFor returning empty.
        Dim sync As Action = Sub()
                                 If ow.IsDisposed OrElse ed.IsDisposed Then Return
                                 Dim labeled = SilaDocumentClassification.LabelEnabled()
                                 Dim clearance As SilaDocumentClassificationLevel = If(labeled, SilaDocumentClassification.CurrentClearance(), SilaDocumentClassificationLevel.Normal)
                                 Dim reason = If(labeled, ReasonFor(state), "")
                                 ed.ApplyAccess(labeled, clearance, labeled AndAlso reason = "", reason)
                             End Sub
        ' Re-reads the stored level, discards any unsaved choice and refreshes access.
        Dim load As Action = Sub()
                                 If ow.IsDisposed OrElse ed.IsDisposed Then Return
                                 Dim id = CardId(tb)
                                 state.Loaded = If(id > 0, ReadAccountLevel(ConnectionText(), id), SilaDocumentClassificationLevel.Normal)
                                 state.ExistedAtLoad = id > 0
                                 state.Chosen = Nothing
                                 ed.Level = state.Loaded
                                 sync.Invoke()
                             End Sub
        ' Committing writes nothing; the choice waits in Chosen until AfterCardSaved.
        AddHandler ed.CommitRequested, Sub()
                                           state.Chosen = ed.PendingLevel
                                           ed.DropPending()
                                           ed.ShowNote("تُثبَّت الدرجة عند حفظ الحساب.")
                                       End Sub
        ' The pending flag folds a burst of TextChanged events into one deferred load; BeginInvoke
        ' needs the form's handle.
        Dim pending = False
        AddHandler tb.TextChanged, Sub()
                                       If pending OrElse ow.IsDisposed OrElse Not ow.IsHandleCreated Then Return
                                       pending = True
                                       ow.BeginInvoke(New MethodInvoker(Sub()
                                                                            pending = False
                                                                            load.Invoke()
                                                                        End Sub))
                                   End Sub
        AddHandler ow.Shown, Sub() load.Invoke()
        ' Activation rechecks permissions, which may have changed while another form had focus.
        AddHandler ow.Activated, Sub() sync.Invoke()
        AddHandler ow.FormClosing, Sub() ed.FlushPending()
        ' With a handle the level loads now; otherwise only access is set, and the Shown handler
        ' loads later.
        If ow.IsHandleCreated Then load.Invoke() Else sync.Invoke()
    End Sub

    ''' <summary>
    ''' Returns the number of older documents raised, or 0. Chosen is cleared before any database
    ''' work, so a second call does nothing.
    ''' </summary>
    Public Shared Function AfterCardSaved(owner As Form, treeId As Long) As Integer
        Dim state As CardState = Nothing
        If owner Is Nothing OrElse Not Cards.TryGetValue(owner, state) Then Return 0
        If Not state.Chosen.HasValue OrElse treeId <= 0 Then Return 0
        Dim applied = state.Chosen.Value
        ' A new account counts as Normal before the save.
        Dim beforeSave = If(state.ExistedAtLoad, state.Loaded, SilaDocumentClassificationLevel.Normal)
        Dim primaryExisted = state.ExistedAtLoad
        state.Chosen = Nothing
        ' No write when the choice equals the baseline and the database already holds it. For
        ' example, loaded 2, chosen 2, stored 2 returns 0.
        If applied = beforeSave AndAlso ReadAccountLevel(ConnectionText(), treeId) = applied Then Return 0
        Dim clearance = SilaDocumentClassification.CurrentClearance()
        Dim saveError = SaveAccountLevel(ConnectionText(), treeId, applied, clearance)
        If saveError <> "" Then
            state.Editor.ShowNote(saveError)
            Return 0
        End If
        state.Loaded = applied
        ' Offers the raise only for an account that existed at load, a strictly higher level, and
        ' at least one kind with older documents. For example, going from 1 to 3 on an existing
        ' account with older invoices goes on to ask.
        If Not primaryExisted OrElse CByte(applied) <= CByte(beforeSave) OrElse CountOlderDocuments(ConnectionText(), treeId, applied) = 0 Then Return 0
        Dim confirmed As Boolean = If(AskRaiseOlder IsNot Nothing, AskRaiseOlder.Invoke(owner), XtraMessageBox.Show(owner, RaiseQuestion, SecretAccountTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes)
        If Not confirmed Then Return 0
        Dim previous = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        Try
            ' Uses the clearance read before the save, the current user's ID and this machine's
            ' name.
            Dim result = RaiseOlderDocuments(ConnectionText(), CurrentActor(), clearance, treeId, applied, Environment.MachineName)
            ' The note gives the raised count and, when any were skipped, the skipped count and
            ' the first failure message.
            state.Editor.ShowNote(If(result.Skipped = 0, "رُفعت " & result.Raised.ToString(Globalization.CultureInfo.InvariantCulture) & " مستند.", "رُفعت " & result.Raised.ToString(Globalization.CultureInfo.InvariantCulture) & " مستند، وتعذّر " & result.Skipped.ToString(Globalization.CultureInfo.InvariantCulture) & ". " & result.Note))
            Return result.Raised
        Finally
            Cursor.Current = previous
        End Try
    End Function

End Class
