' Seeds a company database with its base document types, books (TblSheet rows), group-to-book
' links and a default currency, and separately creates the extra books with their own numbering
' tables. SeedBooks opens one connection and runs SeedDocumentTypes, SeedSheetsAndGroups and
' SeedCurrency in that order, so the sheet rows are written after the document types they mirror.
' Each step sends its SQL through ExecuteAndReport, which collects SqlException messages into a
' shared list instead of stopping the run. SeedAtFirstLogin chooses between the new-company
' provisioning path and SeedBooks. SeedExtraBooks runs each extra type in its own serializable
' transaction guarded by an application lock.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors

''' <summary>ينشئ كل بيانات الدفاتر المطلوبة بدقة للشركة الجديدة بأنواع SQL مربوطة.</summary>
Public NotInheritable Class SilaCompanySeedService
    ''' <summary>
    ''' The private constructor means the class cannot be instantiated, so all of its members are
    ''' shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' This is the insert order for TblDocumentType. It has 24 entries, with type 24 placed right
    ''' after 7. SeedDocumentTypes walks this array in every branch, so it decides which types exist
    ''' and in what order they are written.
    ''' </summary>
    Private Shared ReadOnly SeedDocumentTypeOrder As Integer() = {1, 2, 3, 4, 5, 6, 7, 24, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23}
    ''' <summary>
    ''' These are the book types written to TblSheet when that table is empty. It covers types 1 to
    ''' 23 only, so type 24 gets a document type row but no book from this path.
    ''' </summary>
    Private Shared ReadOnly SeedBookTypes As Integer() = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23}
    ''' <summary>
    ''' These are the types backfilled into a TblSheet that already has rows. Types 1 to 12 are
    ''' never added by the backfill.
    ''' </summary>
    Private Shared ReadOnly MissingBookTypes As Integer() = {13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23}

    ''' <summary>أنواع المستندات الإضافية الثلاثة.</summary>
    Public Shared ReadOnly ExtraBookTypes As Integer() = {24, 25, 26}

    ''' <summary>
    ''' Maps a document type to its numbering table name, which is stored in TblNoName. Any unmapped
    ''' type returns an empty string, so a row written for it gets TblNoName set to ''.
    ''' </summary>
    Private Shared Function DocumentTypeTable(ByVal documentType As Integer) As String
        Select Case documentType
            Case 1 : Return "TblFatoraPayNo"
            Case 2 : Return "TblFatoraShraNo"
            Case 3 : Return "TblFatoraReturnPayNo"
            Case 4 : Return "TblFatoraReturnShraNo"
            Case 5 : Return "TblFatoraTempPayNo"
            Case 6 : Return "TblFatoraFirstNo"
            Case 7 : Return "TblFatoraJardNo"
            Case 24 : Return "TblFatoraJardMemoNo"
            Case 8 : Return "TblEsalQabdNo"
            Case 9 : Return "TblEsalSarfNo"
            Case 10 : Return "TblFatoraStoreNo"
            Case 11 : Return "TblQaidMalyNo"
            Case 12 : Return "TblEsalTahweelNo"
            Case 13 : Return "TblFatoraTempShraNo"
            Case 14 : Return "TblFatoraEntajNo"
            Case 15 : Return "TblFatoraSarfNo"
            Case 16 : Return "TblFatoraEstelamNo"
            Case 17 : Return "TblFatoraGarmetraPayNo"
            Case 18 : Return "TblFatoraGarmetraShraNo"
            Case 19 : Return "TblCurrencyEsalShraNo"
            Case 20 : Return "TblCurrencyEsalPayNo"
            Case 21 : Return "TblEsalHajezNo"
            Case 22 : Return "TblKhedmaNo"
            Case 23 : Return "TblAlamalyat"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Builds a literal INSERT statement. The name is embedded as an N'' Unicode literal. For
    ''' example, type 3 gives VALUES (3, N'&lt;name&gt;', 'TblFatoraReturnPayNo').
    ''' </summary>
    Private Shared Function DocumentTypeInsertSql(ByVal documentType As Integer) As String
        Return "INSERT [TblDocumentType] ([DocumentType], [DocumentTypeName], [TblNoName]) VALUES (" &
            documentType.ToString(Globalization.CultureInfo.InvariantCulture) & ", N'" & SilaDocumentTypeNames.Name(documentType) &
            "', '" & DocumentTypeTable(documentType) & "')"
    End Function

    ''' <summary>
    ''' Does a linear scan of the already-filled table. Null cells are skipped, and each value is
    ''' compared as Int32, so a value that cannot convert to Int32 throws.
    ''' </summary>
    Private Shared Function RowExists(ByVal table As DataTable, ByVal columnName As String, ByVal value As Integer) As Boolean
        For Each row As DataRow In table.Rows
            If Not row.IsNull(columnName) AndAlso Convert.ToInt32(row(columnName), Globalization.CultureInfo.InvariantCulture) = value Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns an error text rather than throwing for a blank connection string. Otherwise it
    ''' returns the collected SqlException messages joined by CRLF, where an empty string means none
    ''' occurred. A failure in Open is not caught here.
    ''' </summary>
    Public Shared Function SeedBooks(ByVal connectionString As String, ByVal showErrors As Boolean) As String
        If String.IsNullOrWhiteSpace(connectionString) Then Return "نص اتصال قاعدة البيانات غير متوفر."
        Dim errors As New List(Of String)()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            SeedDocumentTypes(connection, showErrors, errors)
            SeedSheetsAndGroups(connection, showErrors, errors)
            SeedCurrency(connection, errors)
        End Using
        Return String.Join(vbCrLf, errors.ToArray())
    End Function

    ''' <summary>
    ''' Treats the database as newly created ("birth") only when TblSheet, TblFatora and TblQaidNo
    ''' are all empty.
    ''' </summary>
    Public Shared Sub SeedAtFirstLogin(ByVal connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Return
        Dim isBirth As Boolean = False
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlCommand("SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblSheet) OR EXISTS(SELECT 1 FROM dbo.TblFatora) OR EXISTS(SELECT 1 FROM dbo.TblQaidNo) THEN 0 ELSE 1 END", connection)
                    isBirth = Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1
                End Using
            End Using
        Catch ex As SqlException
            ' If the probe fails with a SqlException, the database is treated as not new, and the
            ' code falls through to the normal SeedBooks path.
            isBirth = False
        End Try

        ' After successful provisioning the method returns without calling SeedBooks. Any
        ' exception is captured and the code then falls back to SeedBooks with error dialogs
        ' enabled.
        If isBirth Then
            Try
                VelratoNewCompanyProvisioning.EnsureAdministratorRoleAtBirth(connectionString)
                VelratoNewCompanyProvisioning.Complete(connectionString)
                Return
            Catch ex As Exception
                VelratoFailureDiagnostics.Capture(ex, "SilaCompanySeedService.SeedAtFirstLogin", "new company provisioning", Nothing)
            End Try
        End If

        SeedBooks(connectionString, True)
    End Sub

    ''' <summary>
    ''' Runs a full seed when TblDocumentType is empty, and otherwise adds missing types and fills
    ''' in table names.
    ''' </summary>
    Private Shared Sub SeedDocumentTypes(ByVal connection As SqlConnection, ByVal showErrors As Boolean, ByVal errors As List(Of String))
        Dim table As New DataTable()
        Using adapter As New SqlDataAdapter("SELECT * FROM dbo.TblDocumentType", connection)
            adapter.Fill(table)
        End Using
        ' In the empty case, the TRUNCATE and all inserts go out as one batch. A failure therefore
        ' produces a single error entry and at most one message box.
        If table.Rows.Count = 0 Then
            Dim sql As New List(Of String)()
            sql.Add("TRUNCATE table TblDocumentType")
            For Each documentType As Integer In SeedDocumentTypeOrder
                sql.Add(DocumentTypeInsertSql(documentType))
            Next
            ExecuteAndReport(connection, String.Join(vbCrLf, sql.ToArray()), "توجد مشكلة في إضافة أنواع المستندات", showErrors, errors)
        Else
            ' Adds each missing type on its own. There is no user message and dialogs are
            ' suppressed, so failures only reach the returned error list.
            For Each documentType As Integer In SeedDocumentTypeOrder
                If Not RowExists(table, "DocumentType", documentType) Then
                    ExecuteAndReport(connection, DocumentTypeInsertSql(documentType), "", False, errors)
                End If
            Next
            ' The update pass runs for every type, including ones just inserted. Type 24 has its
            ' name and table overwritten unconditionally. For other types, TblNoName is filled
            ' only when it is NULL or empty, so existing table names are kept.
            For Each documentType As Integer In SeedDocumentTypeOrder
                Dim updateSql As String
                If documentType = 24 Then
                    updateSql = "UPDATE TblDocumentType SET DocumentTypeName=N'" & SilaDocumentTypeNames.Name(24) & "', TblNoName= '" & DocumentTypeTable(24) & "' WHERE DocumentType=24"
                Else
                    updateSql = "UPDATE TblDocumentType SET TblNoName= '" & DocumentTypeTable(documentType) & "' WHERE DocumentType=" & documentType.ToString(Globalization.CultureInfo.InvariantCulture) & " AND (TblNoName IS NULL OR TblNoName='' ) "
                End If
                ExecuteAndReport(connection, updateSql, "", False, errors)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirrors SeedDocumentTypes for TblSheet. An empty table gets all books plus group links,
    ''' while a non-empty one gets only the missing types 13 to 23.
    ''' </summary>
    Private Shared Sub SeedSheetsAndGroups(ByVal connection As SqlConnection, ByVal showErrors As Boolean, ByVal errors As List(Of String))
        Dim table As New DataTable()
        Using adapter As New SqlDataAdapter("SELECT * FROM dbo.TblSheet", connection)
            adapter.Fill(table)
        End Using
        If table.Rows.Count = 0 Then
            ' The timestamp is captured once, so every seeded sheet shares the same SaveDate and
            ' SaveTime. ExecuteAndReport binds the DateTime as a Date and the TimeSpan as a Time.
            Dim date1 As DateTime = DateTime.Now
            Dim sql As New List(Of String)()
            sql.Add("TRUNCATE table TblSheet")
            For Each documentType As Integer In SeedBookTypes
                ' StopFatoraQaid is 1 only for type 6 and 0 for every other type.
                sql.Add("INSERT [TblSheet] ([DocumentType], [SheetName], [TblNoName], [StopFatoraQaid], [StopFatoraHaraka], [SaveUser], [SaveDate], [SaveTime], [Del]) VALUES (" &
                    documentType.ToString(Globalization.CultureInfo.InvariantCulture) & ", N'" & SilaDocumentTypeNames.Name(documentType) &
                    "', '" & DocumentTypeTable(documentType) & "', " & (If(documentType = 6, "1", "0")).ToString(Globalization.CultureInfo.InvariantCulture) & ", 0, 0, @SaveDate, @SaveTime, 0)")
            Next
            ExecuteAndReport(connection, String.Join(vbCrLf, sql.ToArray()), "توجد مشكلة في إضافة الدفاتر", showErrors, errors, "@SaveDate", date1.Date, "@SaveTime", date1.TimeOfDay)
            ' Grants every group in TblSecurity access to each non-deleted book of types 1 to 23,
            ' and NOT EXISTS skips pairs already present. It runs after the sheet insert so the
            ' SheetIDs exist. For example, 2 groups times 23 books gives 46 rows. It is still
            ' attempted if the sheet insert failed.
            ExecuteAndReport(connection, "INSERT [TblGroupAndSheet] ([GroupNo], [SheetID]) SELECT s.GroupNo, b.SheetID FROM TblSecurity s CROSS JOIN TblSheet b WHERE b.DocumentType BETWEEN 1 AND 23 AND ISNULL(b.Del,0)<>1 AND NOT EXISTS (SELECT 1 FROM TblGroupAndSheet x WHERE x.GroupNo=s.GroupNo AND x.SheetID=b.SheetID)", "توجد مشكلة في إضافة دفاتر المجموعة", showErrors, errors)
        Else
            ' This backfill creates no TblGroupAndSheet links, and each row gets its own
            ' timestamp.
            For Each documentType As Integer In MissingBookTypes
                If Not RowExists(table, "DocumentType", documentType) Then
                    Dim date1 As DateTime = DateTime.Now
                    Dim sql As String = "INSERT [TblSheet] ([DocumentType], [SheetName], [TblNoName], [StopFatoraQaid], [StopFatoraHaraka], [SaveUser], [SaveDate], [SaveTime], [Del]) VALUES (" &
                        documentType.ToString(Globalization.CultureInfo.InvariantCulture) & ", N'" & SilaDocumentTypeNames.Name(documentType) &
                        "', '" & DocumentTypeTable(documentType) & "', 0, 0, 0, @SaveDate, @SaveTime, 0)"
                    ExecuteAndReport(connection, sql, "", False, errors, "@SaveDate", date1.Date, "@SaveTime", date1.TimeOfDay)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs only when TblCurrency has no rows at all.
    ''' </summary>
    Private Shared Sub SeedCurrency(ByVal connection As SqlConnection, ByVal errors As List(Of String))
        Using command As New SqlCommand("SELECT CASE WHEN EXISTS (SELECT 1 FROM dbo.TblCurrency) THEN 1 ELSE 0 END", connection)
            If Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1 Then Return
        End Using
        ' Adds a currency with exchange rate 1 and Del 0, using a bound NVarChar name.
        ExecuteAndReport(connection, "INSERT [TblCurrency] ([CurrName], [CurrSarf], [Del]) VALUES (@CurrName, 1, 0)", "", False, errors, "@CurrName", "دينار ليبي")
        ' Points the program setting at CurrID 1 on every row of TblProgSetting. It runs even if
        ' the insert above failed.
        ExecuteAndReport(connection, "UPDATE TblProgSetting SET CurrID=1", "", False, errors)
    End Sub

    ''' <summary>
    ''' ينشئ الدفاتر الإضافية: صفوف في TblSheet وجداول ترقيم وربط بالمجموعات.
    ''' </summary>
    Public Shared Function SeedExtraBooks(ByVal connectionString As String, ByVal notes As List(Of String)) As List(Of Long)
        ' Only sheet IDs whose transaction committed are collected here. The notes list is
        ' optional, and every note write is skipped when it is Nothing.
        Dim created As New List(Of Long)()
        ' Unlike SeedBooks, a blank connection string throws here instead of returning a message.
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New InvalidOperationException("نص اتصال قاعدة البيانات غير متوفر.")
        For Each documentType As Integer In ExtraBookTypes
            Try
                ' Each type gets its own connection and transaction, so a type that commits stays
                ' committed even if a later type fails.
                Using connection As New SqlConnection(connectionString)
                    connection.Open()
                    Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                        Dim name As String = ""
                        Using command As New SqlCommand("SELECT TOP(1) DocumentTypeName FROM dbo.TblDocumentType WHERE DocumentType=@Type", connection, transaction)
                            command.Parameters.Add("@Type", SqlDbType.Int).Value = documentType
                            Dim value As Object = command.ExecuteScalar()
                            ' The book name comes from TblDocumentType. A missing or NULL name
                            ' yields "", and the type is then skipped.
                            name = If(value Is Nothing OrElse IsDBNull(value), "", Convert.ToString(value, Globalization.CultureInfo.InvariantCulture).Trim())
                        End Using
                        If name = "" Then
                            If notes IsNot Nothing Then notes.Add("دفتر إضافي متخطى (" & documentType.ToString(Globalization.CultureInfo.InvariantCulture) & "): نوع المستند غير موجود بعد")
                            ' Continue For leaves the Using blocks, so the uncommitted transaction
                            ' is disposed and rolled back.
                            Continue For
                        End If
                        ' Takes an exclusive application lock per type, owned by the transaction
                        ' and so released at commit or rollback. It waits up to 15000 ms. A
                        ' negative return means the lock was not granted and raises
                        ' InvalidOperationException. That exception is not a SqlException, so it
                        ' is not wrapped below and ends the whole loop.
                        Using command As New SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@Resource,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; SELECT @r;", connection, transaction)
                            command.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = "Sila:BookSeed:" & documentType.ToString(Globalization.CultureInfo.InvariantCulture)
                            If Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) < 0 Then Throw New InvalidOperationException("SILA_BOOK_SEED_LOCK_FAILED")
                        End Using
                        ' لا يُنشأ الدفتر مرتين.
                        Using command As New SqlCommand("IF EXISTS (SELECT 1 FROM dbo.TblSheet WHERE DocumentType=@Type AND ISNULL(Del,0)<>1) SELECT 1 ELSE SELECT 0", connection, transaction)
                            command.Parameters.Add("@Type", SqlDbType.Int).Value = documentType
                            If Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1 Then
                                If notes IsNot Nothing Then notes.Add("دفتر إضافي متخطى (" & documentType.ToString(Globalization.CultureInfo.InvariantCulture) & "): للنوع دفتر بالفعل")
                                Continue For
                            End If
                        End Using
                        Dim sheetId As Long
                        ' TblNoName starts NULL because the numbering table name depends on the
                        ' new SheetID. SCOPE_IDENTITY returns that ID from the same scope.
                        Using command As New SqlCommand("INSERT dbo.TblSheet (DocumentType, SheetName, TblNoName, StopFatoraQaid, StopFatoraHaraka, SaveUser, SaveDate, SaveTime, Del) VALUES (@Type, @Name, NULL, 0, 0, 0, @SaveDate, @SaveTime, 0); SELECT CONVERT(bigint, SCOPE_IDENTITY());", connection, transaction)
                            command.Parameters.Add("@Type", SqlDbType.Int).Value = documentType
                            command.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value = name
                            command.Parameters.Add("@SaveDate", SqlDbType.Date).Value = DateTime.Now.Date
                            command.Parameters.Add("@SaveTime", SqlDbType.Time).Value = DateTime.Now.TimeOfDay
                            sheetId = Convert.ToInt64(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
                        End Using

                        Dim numberColumn As String = Nothing
                        Dim baseTable As String = SilaBookService.NumberingTableBase(documentType, numberColumn)
                        ' Skipping here disposes the transaction uncommitted, so the TblSheet row
                        ' inserted above is rolled back as well.
                        If baseTable Is Nothing OrElse numberColumn Is Nothing Then
                            If notes IsNot Nothing Then notes.Add("دفتر إضافي متخطى (" & documentType.ToString(Globalization.CultureInfo.InvariantCulture) & "): لا جدول ترقيم لهذا النوع")
                            Continue For
                        End If
                        ' The numbering table is per book. For example, SheetID 57 gives
                        ' "<base>_57".
                        Dim documentTable As String = baseTable & "_" & sheetId.ToString(Globalization.CultureInfo.InvariantCulture)
                        ' The OBJECT_ID guard leaves an existing table untouched. The new table
                        ' numbers from 1 with a bigint identity as its clustered key, and because
                        ' the CREATE runs inside the transaction, a rollback discards it.
                        Using command As New SqlCommand("IF OBJECT_ID(@ObjectId) IS NULL CREATE TABLE [dbo].[" & documentTable & "]([" & numberColumn & "] [bigint] IDENTITY(1,1) NOT NULL,[SaveUser] [bigint] NULL, CONSTRAINT [PK_" & documentTable & "] PRIMARY KEY CLUSTERED ([" & numberColumn & "] ASC))", connection, transaction)
                            command.Parameters.Add("@ObjectId", SqlDbType.NVarChar, 400).Value = "dbo." & documentTable
                            command.ExecuteNonQuery()
                        End Using
                        ' Only now does the book record which numbering table it uses.
                        Using command As New SqlCommand("UPDATE dbo.TblSheet SET TblNoName=@Table WHERE SheetID=@SheetID", connection, transaction)
                            command.Parameters.Add("@Table", SqlDbType.NVarChar, 200).Value = documentTable
                            command.Parameters.Add("@SheetID", SqlDbType.BigInt).Value = sheetId
                            command.ExecuteNonQuery()
                        End Using
                        ' Links the new book to every group with a non-null GroupNo and skips
                        ' existing pairs.
                        Using command As New SqlCommand("INSERT dbo.TblGroupAndSheet (GroupNo, SheetID) SELECT s.GroupNo, @SheetID FROM dbo.TblSecurity s WHERE s.GroupNo IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbo.TblGroupAndSheet x WHERE x.GroupNo=s.GroupNo AND x.SheetID=@SheetID)", connection, transaction)
                            command.Parameters.Add("@SheetID", SqlDbType.BigInt).Value = sheetId
                            command.ExecuteNonQuery()
                        End Using
                        ' Commit comes before the ID is recorded, so the returned list never holds
                        ' a rolled-back sheet.
                        transaction.Commit()
                        created.Add(sheetId)
                        If notes IsNot Nothing Then notes.Add("دفتر إضافي أنشئ: " & name & " (" & documentType.ToString(Globalization.CultureInfo.InvariantCulture) & ")")
                    End Using
                End Using
            Catch ex As SqlException
                ' Wraps a SqlException with the failing type number and stops processing the
                ' remaining types.
                Throw New InvalidOperationException("تعذر إنشاء دفتر النوع " & documentType.ToString(Globalization.CultureInfo.InvariantCulture) & " للشركة الجديدة.", ex)
            End Try
        Next
        Return created
    End Function

    ''' <summary>يفعّل بادئات حروف الترقيم لكل أنواع المستندات.</summary>
    Public Shared Function ApplyLetterPrefixes(ByVal connectionString As String) As Integer
        ' Returns the count of the collection returned by ApplyDefaultPrefixes, which is called
        ' with 0L as its second argument.
        Return VelratoDocumentNumbering.ApplyDefaultPrefixes(connectionString, 0L).Count
    End Function

    ''' <summary>
    ''' The trailing arguments are read as name/value pairs, and an odd last element is ignored. The
    ''' return value is True when a SqlException was caught and False when the statement ran.
    ''' </summary>
    Private Shared Function ExecuteAndReport(ByVal connection As SqlConnection, ByVal sql As String, ByVal customerMessage As String, ByVal showErrors As Boolean, ByVal errors As List(Of String), ByVal ParamArray parameters As Object()) As Boolean
        Try
            Using command As New SqlCommand(sql, connection)
                ' The command timeout is 300 seconds, so large seeding batches are not cut off at
                ' the default timeout.
                command.CommandTimeout = 300
                For index As Integer = 0 To parameters.Length - 2 Step 2
                    Dim name As String = Convert.ToString(parameters(index), Globalization.CultureInfo.InvariantCulture)
                    ' A Nothing value is sent as DBNull.
                    Dim value As Object = If(parameters(index + 1), DBNull.Value)
                    ' The SQL type is chosen from the value's runtime type: DateTime binds as Date
                    ' (time part dropped), TimeSpan as Time, and anything else as NVarChar(200).
                    If TypeOf value Is DateTime Then
                        command.Parameters.Add(name, SqlDbType.Date).Value = value
                    ElseIf TypeOf value Is TimeSpan Then
                        command.Parameters.Add(name, SqlDbType.Time).Value = value
                    Else
                        command.Parameters.Add(name, SqlDbType.NVarChar, 200).Value = value
                    End If
                Next
                command.ExecuteNonQuery()
            End Using
            Return False
        Catch ex As SqlException
            errors.Add(ex.Message)
            ' The error text is always recorded. A dialog appears only when both a user message is
            ' supplied and showErrors is True.
            If customerMessage <> "" AndAlso showErrors Then XtraMessageBox.Show(customerMessage, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return True
        End Try
    End Function
End Class
