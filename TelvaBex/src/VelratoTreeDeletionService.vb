' Checks whether a party card's accounts, or a single chart account, are referenced anywhere in
' the database, and deletes them inside a transaction only if they are not.
' PartyAccountsForDeletionWithin collects the card's accounts and locks every row it inspects with
' UPDLOCK/HOLDLOCK, so its verdict holds until the caller's transaction ends.
' DeletePartyAccountsWithin then removes those accounts, so the caller must run both, in that
' order, on one connection and transaction. DeleteUnusedAccount does its own check and delete for
' one account, opens its own serializable transaction, and reports the outcome as a message
' string. Reference columns come from a scan of the catalog by name pattern.
Imports System.Data.SqlClient

Friend NotInheritable Class VelratoTreeDeletionService
    ''' <summary>
    ''' The private constructor leaves the class as a holder of shared methods only.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the distinct positive account IDs that belong to the card. Throws
    ''' DBConcurrencyException when the card is missing or deleted, and InvalidOperationException
    ''' when the party or any of its accounts is referenced elsewhere. An empty list is possible,
    ''' and in that case only party references are checked.
    ''' </summary>
    Friend Shared Function PartyAccountsForDeletionWithin(connection As SqlConnection, transaction As SqlTransaction, partyID As Long) As List(Of Long)
        ' يمنع أي عملية موازية من ربط حساب بالبطاقة وقت الفحص.
        Dim accounts As New List(Of Long)()
        Using cmdCard As New SqlCommand("SELECT CustomerTreeID,SupplierTreeID FROM dbo.TblParty WITH(UPDLOCK,HOLDLOCK) WHERE PartyID=@party AND Del=0", connection, transaction)
            cmdCard.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
            Using reader = cmdCard.ExecuteReader()
                If Not reader.Read() Then Throw New DBConcurrencyException("البطاقة لم تعد متاحة؛ أعد تحميل القائمة.")
                ' Index 0 is CustomerTreeID and 1 is SupplierTreeID, following the SELECT order.
                ' Zero, negative and repeated IDs are skipped, so if both columns hold 120 the
                ' list is {120}.
                For index = 0 To 1
                    If Not reader.IsDBNull(index) Then
                        Dim accountID As Long = Convert.ToInt64(reader.GetValue(index))
                        If accountID > 0 AndAlso Not accounts.Contains(accountID) Then accounts.Add(accountID)
                    End If
                Next
            End Using
        End Using
        ' بعض الإصدارات تخزن الحسابات الإضافية في TblPartyLink وليس في TblParty.
        Using cmdLinks As New SqlCommand("IF OBJECT_ID(N'dbo.TblPartyLink',N'U') IS NOT NULL SELECT TreeID FROM dbo.TblPartyLink WITH(UPDLOCK,HOLDLOCK) WHERE PartyID=@party AND Del=0", connection, transaction)
            cmdLinks.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
            ' When the link table does not exist the batch returns no rows, so nothing is added.
            Using reader = cmdLinks.ExecuteReader()
                While reader.Read()
                    Dim accountID As Long = Convert.ToInt64(reader.GetValue(0))
                    If accountID > 0 AndAlso Not accounts.Contains(accountID) Then accounts.Add(accountID)
                End While
            End Using
        End Using
        ' بطاقة من نوعين تستهلك الحسابين معًا، لذلك يُفحص استخدامهما خارج هذه البطاقة.
        Dim usageReferences As New List(Of String())()
        ' Finds user-table columns of the listed numeric types whose names look like account,
        ' treasury or party references. It leaves out TblTree's own key, TblTreeMelsavel,
        ' TblParty's own PartyID and TblPartyContact. In LIKE 'TreeID[_]%' the brackets make the
        ' underscore a literal character.
        Using cmd = New SqlCommand("SELECT SCHEMA_NAME(t.schema_id),t.name,c.name FROM sys.tables t JOIN sys.columns c ON c.object_id=t.object_id WHERE c.system_type_id IN(48,52,56,127,106,108) AND (c.name=N'TreeID' OR c.name IN(N'TreeParentID',N'CardParentOverrideID') OR c.name LIKE N'TreeID[_]%' OR c.name LIKE N'%TreeID' OR c.name LIKE N'%KhazenaID' OR c.name LIKE N'%PartyID') AND NOT(SCHEMA_NAME(t.schema_id)=N'dbo' AND ((t.name=N'TblTree' AND c.name=N'TreeID') OR t.name=N'TblTreeMelsavel' OR (t.name=N'TblParty' AND c.name=N'PartyID') OR t.name=N'TblPartyContact')) ORDER BY t.name,c.column_id", connection, transaction)
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    usageReferences.Add(New String() {reader.GetString(0), reader.GetString(1), reader.GetString(2)})
                End While
            End Using
        End Using
        Const usedMessage As String = "لا يمكن حذف البطاقة أو حساباتها لوجود حركة أو مستندات أو ارتباطات عليها. تبقى البطاقة وجميع حساباتها محفوظة."
        For Each usage In usageReferences
            ' Columns ending in PartyID are compared with the party ID alone; every other column
            ' is compared with each collected account.
            Dim isPartyReference = usage(2).EndsWith("PartyID", StringComparison.OrdinalIgnoreCase)
            For Each accountID In If(isPartyReference, New List(Of Long) From {partyID}, accounts)
                Dim exclusion = ""
                ' In TblParty the card's own row and deleted cards are ignored. For example,
                ' account 120 held by card 7 does not block deleting card 7, but the same account
                ' held by live card 9 does.
                If usage(0) = "dbo" AndAlso usage(1) = "TblParty" Then exclusion = " AND PartyID<>@party AND Del=0"
                If usage(0) = "dbo" AndAlso usage(1) = "TblPartyLink" Then
                    ' PartyID columns in TblPartyLink are skipped because those rows are the
                    ' card's own links; account columns there ignore the card's own links and
                    ' deleted ones.
                    If isPartyReference Then Continue For
                    exclusion = " AND PartyID<>@party AND Del=0"
                End If
                ' Table and column names come from the catalog and are bracketed; values travel as
                ' parameters. @party is always supplied but is only referenced when an exclusion
                ' is appended.
                Using cmdUsage As New SqlCommand("SELECT TOP(1) 1 FROM " & QuoteName(usage(0)) & "." & QuoteName(usage(1)) & " WITH(UPDLOCK,HOLDLOCK) WHERE " & QuoteName(usage(2)) & "=@id" & exclusion, connection, transaction)
                    cmdUsage.Parameters.Add("@id", SqlDbType.BigInt).Value = accountID
                    cmdUsage.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
                    ' The first match aborts the check, and rollback is left to the caller.
                    If cmdUsage.ExecuteScalar() IsNot Nothing Then Throw New InvalidOperationException(usedMessage)
                End Using
            Next
        Next
        For Each accountID In accounts
            ' A nonzero TreeMelsavel on any of the accounts also blocks deletion.
            Using cmd As New SqlCommand("SELECT TOP(1) 1 FROM dbo.TblTree WITH(UPDLOCK,HOLDLOCK) WHERE TreeID=@id AND ISNULL(TreeMelsavel,0)<>0", connection, transaction)
                cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = accountID
                If cmd.ExecuteScalar() IsNot Nothing Then Throw New InvalidOperationException(usedMessage)
            End Using
        Next
        ' This list is what DeletePartyAccountsWithin expects as input.
        Return accounts
    End Function

    ''' <summary>
    ''' Deletes each account with no checks of its own, and does not touch the card row. It relies
    ''' on PartyAccountsForDeletionWithin having run earlier in the same transaction.
    ''' </summary>
    Friend Shared Sub DeletePartyAccountsWithin(connection As SqlConnection, transaction As SqlTransaction, accounts As IEnumerable(Of Long))
        For Each accountID In accounts
            ' TblTreeMelsavel rows go first so none are left pointing at a removed account.
            Using delete As New SqlCommand("IF OBJECT_ID(N'dbo.TblTreeMelsavel',N'U') IS NOT NULL DELETE FROM dbo.TblTreeMelsavel WHERE TreeID=@id; DELETE FROM dbo.TblTree WHERE TreeID=@id", connection, transaction)
                delete.Parameters.Add("@id", SqlDbType.BigInt).Value = accountID
                delete.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Returns an empty string on success; otherwise it returns a message for an invalid ID, a
    ''' missing account, an account in use, or the text of any exception.
    ''' </summary>
    Public Shared Function DeleteUnusedAccount(connectionString As String, treeID As Long) As String
        ' Zero and negative IDs are rejected before any connection is opened.
        If treeID <= 0 Then Return "رقم الحساب غير صالح."

        ' يُحذف الحساب نهائيًا داخل معاملة قابلة للتراجع مع فحص مقيّد لجميع مرجعيات TreeID.
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' The serializable level, together with the range locks below, stops new
                ' references to the account from being committed until this transaction ends.
                Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' نقفل صف الحساب قبل الفحص حتى لا يُربط ببطاقة أو مستند أثناء الحذف.
                    Using lock As New SqlCommand("SELECT TreeID FROM dbo.TblTree WITH (UPDLOCK,HOLDLOCK) WHERE TreeID=@TreeID", connection, transaction)
                        lock.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
                        ' Returning inside the Using disposes the uncommitted transaction, which
                        ' rolls it back.
                        If lock.ExecuteScalar() Is Nothing Then Return "الحساب غير موجود في دليل الحسابات."
                    End Using

                    ' تُكتشف المرجعيات من الـSchema بدل قائمة ثابتة حتى لا ينجح الحذف مع وجود أي ارتباط جديد.
                    Dim references As New List(Of String())
                    ' Uses the same discovery as the party check, but without PartyID columns.
                    ' TblParty stays included, so any card row holding the account blocks
                    ' deletion, deleted cards included.
                    Using find As New SqlCommand("SELECT SCHEMA_NAME(t.schema_id),t.name,c.name FROM sys.tables t JOIN sys.columns c ON c.object_id=t.object_id WHERE c.system_type_id IN (48,52,56,127,106,108) AND (c.name=N'TreeID' OR c.name IN(N'TreeParentID',N'CardParentOverrideID') OR c.name LIKE N'TreeID[_]%' OR c.name LIKE N'%TreeID' OR c.name LIKE N'%KhazenaID') AND NOT (SCHEMA_NAME(t.schema_id)=N'dbo' AND t.name=N'TblTree' AND c.name=N'TreeID') AND NOT (SCHEMA_NAME(t.schema_id)=N'dbo' AND t.name=N'TblTreeMelsavel') ORDER BY t.name,c.column_id", connection, transaction)
                        Using reader = find.ExecuteReader()
                            While reader.Read()
                                references.Add(New String() {reader.GetString(0), reader.GetString(1), reader.GetString(2)})
                            End While
                        End Using
                    End Using

                    For Each ref In references
                        Dim table = QuoteName(ref(0)) & "." & QuoteName(ref(1))
                        ' في كل الجداول يمنع استخدام الحساب ولو كان المستند محذوفًا منطقيًا.
                        ' رابط بطاقة غير محذوفة يبقي الحساب فقط؛ أما روابط البطاقات المحذوفة فلا تمنع الحذف.
                        Dim exclusion = If(ref(0) = "dbo" AndAlso ref(1) = "TblPartyLink", " AND Del=0", "")
                        Using check As New SqlCommand("SELECT TOP(1) 1 FROM " & table & " WITH (UPDLOCK,HOLDLOCK) WHERE " & QuoteName(ref(2)) & "=@TreeID" & exclusion, connection, transaction)
                            check.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
                            If check.ExecuteScalar() IsNot Nothing Then
                                ' The rollback is explicit here before the message is returned.
                                transaction.Rollback()
                                Return "لا يمكن حذف الحساب لارتباطه بحركة أو مستندات أو إعدادات أو حسابات فرعية. يمكنك إخفاؤه مع الاحتفاظ برقمه وحركته."
                            End If
                        End Using
                    Next

                    Using cleanup As New SqlCommand("IF OBJECT_ID(N'dbo.TblTreeMelsavel',N'U') IS NOT NULL DELETE FROM dbo.TblTreeMelsavel WHERE TreeID=@TreeID; DELETE FROM dbo.TblTree WHERE TreeID=@TreeID", connection, transaction)
                        cleanup.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
                        cleanup.ExecuteNonQuery()
                    End Using
                    ' Commit is reached only after every discovered column returned no match.
                    transaction.Commit()
                    Return ""
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, including the connection itself, becomes the returned message; disposal
            ' undoes any uncommitted work.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Brackets an identifier and doubles each closing bracket, so "a]b" becomes "[a]]b]".
    ''' </summary>
    Private Shared Function QuoteName(value As String) As String
        Return "[" & value.Replace("]", "]]") & "]"
    End Function
End Class
