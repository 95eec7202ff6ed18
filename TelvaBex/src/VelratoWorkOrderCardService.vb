''' <summary>
''' Web-callable work-order card service.
''' </summary>
Public NotInheritable Class VelratoWorkOrderCardService
    ''' <summary>
    ''' The queries below repeat 7777 as a literal instead of using this constant, so changing the
    ''' value means changing those SQL strings as well.
    ''' </summary>
    Public Const DocumentType As Long = 7777
    ''' <summary>
    ''' This is the label that UpdateWithin adds to Conflicts when the cost lines were changed by
    ''' someone else since the client read them.
    ''' </summary>
    Public Const LinesCaption As String = "تكلفة العمل"

    ''' <summary>
    ''' Every conversion in both directions uses the invariant culture, so the text exchanged with
    ''' the client does not depend on the server's regional settings.
    ''' </summary>
    Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ''' <summary>
    ''' Whitelist of client-editable header columns. Names must match dbo.TblGarmetraAmal columns. A
    ''' column missing here is never written from client values and never reported back. The type
    ''' code picks the format in FieldText and FieldValue.
    ''' </summary>
    Public Shared ReadOnly CarriedFields As VelratoWorkOrderCardField() = New VelratoWorkOrderCardField() {
        New VelratoWorkOrderCardField("DocumentDate", "d"c, "التاريخ"),
        New VelratoWorkOrderCardField("GarmetraAmalState", "i"c, "حالة أمر العمل"),
        New VelratoWorkOrderCardField("GarmetraAmalType", "i"c, "نوع أمر العمل"),
        New VelratoWorkOrderCardField("GarmetraAmalTasnef", "t"c, "التصنيف"),
        New VelratoWorkOrderCardField("GarmetraAmalName", "t"c, "اسم أمر العمل"),
        New VelratoWorkOrderCardField("AmarAmalWasf", "t"c, "وصف العمل"),
        New VelratoWorkOrderCardField("GarmetraAmalNo", "t"c, "الرقم اليدوي"),
        New VelratoWorkOrderCardField("TreeID", "i"c, "الحساب"),
        New VelratoWorkOrderCardField("TreeCostID", "i"c, "مركز التكلفة"),
        New VelratoWorkOrderCardField("GarmetraAmalTime", "n"c, "ساعات العمل"),
        New VelratoWorkOrderCardField("GarmetraAmalCost", "n"c, "تكلفة أمر العمل"),
        New VelratoWorkOrderCardField("GarmetraAmalDateStart", "d"c, "تاريخ البدء"),
        New VelratoWorkOrderCardField("GarmetraAmalDateFinish", "d"c, "تاريخ الإنجاز"),
        New VelratoWorkOrderCardField("GarmetraAmalDateClose", "d"c, "تاريخ الإقفال"),
        New VelratoWorkOrderCardField("EntajLine", "t"c, "خط الإنتاج"),
        New VelratoWorkOrderCardField("AmarAmalNote", "t"c, "الملاحظات"),
        New VelratoWorkOrderCardField("AsasAltahmel", "i"c, "أساس التحميل"),
        New VelratoWorkOrderCardField("GarmetraAmalTahmelValue", "n"c, "قيمة أساس التحميل"),
        New VelratoWorkOrderCardField("AltahmelQema", "n"c, "قيمة التحميل"),
        New VelratoWorkOrderCardField("GarmetraAmalCostQema", "n"c, "قيمة التكلفة"),
        New VelratoWorkOrderCardField("FatoraID", "i"c, "الفاتورة"),
        New VelratoWorkOrderCardField("FatoraType", "i"c, "دفتر الفاتورة"),
        New VelratoWorkOrderCardField("CloseGarmetraAmalInPayCost", "i"c, "إقفال أمر العمل عند الصرف"),
        New VelratoWorkOrderCardField("ItemID", "i"c, "الصنف"),
        New VelratoWorkOrderCardField("UnitID", "i"c, "الوحدة"),
        New VelratoWorkOrderCardField("UnitKmia", "n"c, "كمية الوحدة"),
        New VelratoWorkOrderCardField("FatoraKmia", "n"c, "الكمية"),
        New VelratoWorkOrderCardField("Kmia", "n"c, "الكمية بالوحدة الأساسية"),
        New VelratoWorkOrderCardField("Sar", "n"c, "السعر"),
        New VelratoWorkOrderCardField("Sum", "n"c, "القيمة"),
        New VelratoWorkOrderCardField("StoreID", "i"c, "المخزن"),
        New VelratoWorkOrderCardField("ReminderDate", "d"c, "تاريخ التذكير"),
        New VelratoWorkOrderCardField("ReminderNote", "t"c, "ملاحظة التذكير"),
        New VelratoWorkOrderCardField("ReminderTime", "h"c, "وقت التذكير"),
        New VelratoWorkOrderCardField("ReminderLeadMinutes", "i"c, "التذكير قبل"),
        New VelratoWorkOrderCardField("BranchID", "i"c, "الفرع"),
        New VelratoWorkOrderCardField("ProjectID", "i"c, "المشروع"),
        New VelratoWorkOrderCardField("ProjectItemID", "i"c, "بند المشروع")
    }

    ''' <summary>
    ''' The constructor is private and every member is Shared, so the class cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Renders a field value as client text with a stable encoding.
    ''' </summary>
    Public Shared Function FieldText(type As Char, value As Object) As String
        ' Null and DBNull both become the empty string, and FieldValue turns an empty string back
        ' into DBNull, so an empty field survives a round trip as NULL.
        If value Is Nothing OrElse IsDBNull(value) Then Return String.Empty

        Select Case type
            Case "n"c
                ' Numbers are rounded to three places with Decimal.Round's default to-even
                ' midpoint rule. For example, 12.3456 gives "12.346" and 1.2345 gives "1.234".
                Return Decimal.Round(Convert.ToDecimal(value, Inv), 3).ToString("0.000", Inv)
            Case "i"c
                ' The fraction is truncated rather than rounded, so 7.9 gives "7" and -7.9 gives
                ' "-7".
                Return Decimal.Truncate(Convert.ToDecimal(value, Inv)).ToString("0", Inv)
            Case "d"c
                Return Convert.ToDateTime(value, Inv).ToString("yyyy-MM-dd", Inv)
            Case "h"c
                ' A TimeSpan is printed with its hours component only, so any whole days are not
                ' shown. Any other value is converted as a DateTime and only its time of day is
                ' kept.
                If TypeOf value Is TimeSpan Then Return (CType(value, TimeSpan)).ToString("hh\:mm\:ss", Inv)
                Return Convert.ToDateTime(value, Inv).ToString("HH:mm:ss", Inv)
            Case Else
                ' Trailing spaces are removed from text, so a padded value compares equal to the
                ' same value without padding. Leading spaces are kept.
                Return Convert.ToString(value, Inv).TrimEnd()
        End Select
    End Function

    ''' <summary>
    ''' Converts client text to the stable SQL value for the declared type.
    ''' </summary>
    Public Shared Function FieldValue(type As Char, text As String) As Object
        ' Only the empty string maps to NULL. Whitespace is passed on to the parsers below, which
        ' reject it for every type except text.
        If String.IsNullOrEmpty(text) Then Return DBNull.Value

        Select Case type
            Case "n"c
                ' Only a sign and a decimal point are accepted. "-1.5" parses, but "1,000" and
                ' "1e3" throw FormatException.
                Return Decimal.Parse(text, Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint, Inv)
            Case "i"c
                ' A decimal point is not allowed here, so "7.0" throws. FieldText's "i" format
                ' never produces a point, so its own output parses back.
                Return Long.Parse(text, Globalization.NumberStyles.AllowLeadingSign, Inv)
            Case "d"c
                ' The date must be exactly "yyyy-MM-dd", the same form FieldText writes, and the
                ' time part is dropped.
                Return Date.ParseExact(text, "yyyy-MM-dd", Inv).Date
            Case "h"c
                Return TimeSpan.ParseExact(text, "hh\:mm\:ss", Inv)
            Case Else
                ' Text is stored as sent and is not trimmed, while FieldText trims the end on the
                ' way out.
                Return text
        End Select
    End Function

    ''' <summary>
    ''' Finds the whitelist description for a carried column.
    ''' </summary>
    Public Shared Function FieldOf(column As String) As VelratoWorkOrderCardField
        ' The column lookup ignores case. Nothing means the column is not on the whitelist, and
        ' both SaveWithin and UpdateWithin use that to drop a client key.
        Return CarriedFields.FirstOrDefault(Function(f) String.Equals(f.Column, column, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Builds one canonical cost-line token.
    ''' </summary>
    Public Shared Function LineText(accountText As String, amount As Object, note As Object) As String
        ' This builds the "account|amount|note" token that UpdateWithin compares line by line. For
        ' example, account "15", amount 250.5 and a null note give "15|250.500|", and a null
        ' amount gives "0.000". Clients must build their tokens the same way or the lines will
        ' never compare equal.
        Return If(accountText, String.Empty) & "|" & FieldText("n"c, If(amount, CObj(0D))) & "|" & FieldText("t"c, note)
    End Function

    ''' <summary>
    ''' Returns the current dynamic-schema columns of the work-order header.
    ''' </summary>
    Public Shared Function ExistingColumns(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction) As HashSet(Of String)
        ' The set ignores case so that whitelist names match the catalog names regardless of case.
        ' If the table is missing, OBJECT_ID returns NULL and the set stays empty.
        Dim columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In VelratoStoreRepository.Table(c, tx, "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblGarmetraAmal',N'U')").Rows
            columns.Add(Convert.ToString(row(0), Inv))
        Next
        Return columns
    End Function

    ''' <summary>
    ''' Reads the live work-order state under lock and derives canonical lines.
    ''' </summary>
    Public Shared Function CurrentState(c As SqlClient.SqlConnection,
                                       tx As SqlClient.SqlTransaction,
                                       workOrderId As Long,
                                       ByRef fields As Dictionary(Of String, String),
                                       ByRef lines As List(Of String)) As Boolean
        ' Both output collections are replaced before the lookup, so a caller gets empty
        ' collections, not stale ones, when the result is False.
        fields = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        lines = New List(Of String)()

        ' UPDLOCK with HOLDLOCK keeps the header row locked until the transaction ends, so the
        ' values UpdateWithin compares cannot change before its UPDATE. Deleted rows are skipped,
        ' and the highest IDNumber wins if several rows share the id.
        Dim table As DataTable =
            VelratoStoreRepository.Table(c, tx,
                "SELECT TOP(1) * FROM dbo.TblGarmetraAmal WITH(UPDLOCK,HOLDLOCK) WHERE GarmetraAmalID=@w AND DocumentType=7777 AND ISNULL(Del,0)<>1 ORDER BY IDNumber DESC",
                "@w", workOrderId)
        ' A missing or deleted work order gives False with both collections empty.
        If table.Rows.Count = 0 Then Return False

        For Each f As VelratoWorkOrderCardField In CarriedFields
            ' Only whitelisted columns that exist in this database are reported. UpdateWithin
            ' relies on this to ignore any other column.
            If table.Columns.Contains(f.Column) Then fields(f.Column) = FieldText(f.Type, table.Rows(0)(f.Column))
        Next

        ' The lines are read in IDNumber order, which is the order WriteLines inserted them. The
        ' comparison in UpdateWithin is therefore sensitive to order.
        For Each row As DataRow In VelratoStoreRepository.Table(c, tx,
            "SELECT AmalTreeID,AmalQema,AmalNote FROM dbo.TblGarmetraAmalAndTree WHERE GarmetraAmalID=@w ORDER BY IDNumber",
            "@w", workOrderId).Rows
            ' The account id is rendered with the integer format, so a stored 15 becomes "15".
            lines.Add(LineText(FieldText("i"c, row("AmalTreeID")), row("AmalQema"), row("AmalNote")))
        Next

        Return True
    End Function

    ''' <summary>
    ''' Reports whether a printed number is already held by another visible work order.
    ''' </summary>
    Public Shared Function NumberUsed(c As SqlClient.SqlConnection,
                                     tx As SqlClient.SqlTransaction,
                                     number As String,
                                     exceptId As Long) As Boolean
        ' A blank number is never treated as taken, so a missing number cannot count as a
        ' duplicate.
        If String.IsNullOrWhiteSpace(number) Then Return False

        ' Stored numbers are converted to text and trimmed on both sides before comparing. The row
        ' being saved and deleted rows are excluded, so " 12 " on another live order counts as a
        ' match for "12".
        Return Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
            "SELECT COUNT(*) FROM dbo.TblGarmetraAmal WHERE DocumentType=7777 AND ISNULL(Del,0)<>1 AND GarmetraAmalID<>@x AND LTRIM(RTRIM(CONVERT(nvarchar(60),DocumentNo)))=@n",
            "@x", exceptId, "@n", number.Trim()), Inv) > 0
    End Function

    ''' <summary>
    ''' Derives the next work-order number inside the create transaction.
    ''' </summary>
    Public Shared Function NextNumber(c As SqlClient.SqlConnection,
                                     tx As SqlClient.SqlTransaction,
                                     workOrderId As Long) As String
        ' This passes the "WO" family, a function that derives the next serial from the DocumentNo
        ' of the newest other work order (read under lock), and a query for up to 300 recent
        ' numbers. The same workOrderId excludes the new row from both.
        Dim n As String = SilaBranchNumbering.FamilyNumber(c, tx, "WO",
            Function() TelvaBexModule.GetNextSerial(If(Convert.ToString(VelratoStoreRepository.Scalar(c, tx,
                "SELECT TOP(1) DocumentNo FROM dbo.TblGarmetraAmal WITH(UPDLOCK,HOLDLOCK) WHERE DocumentType=7777 AND GarmetraAmalID<>@x ORDER BY GarmetraAmalID DESC", "@x", workOrderId), Inv), String.Empty)),
            "SELECT TOP(300) DocumentNo FROM dbo.TblGarmetraAmal WHERE DocumentType=7777 AND GarmetraAmalID<>@x ORDER BY GarmetraAmalID DESC",
            workOrderId)

        ' If no number can be derived, the id itself becomes the number. For example, id 512 gives
        ' "512".
        If String.IsNullOrWhiteSpace(n) Then n = workOrderId.ToString(Inv)
        Return n
    End Function

    ''' <summary>
    ''' Inserts a final new work-order root and full cost-line materialization.
    ''' </summary>
    Public Shared Function SaveWithin(c As SqlClient.SqlConnection,
                                     tx As SqlClient.SqlTransaction,
                                     values As Dictionary(Of String, Object),
                                     costLines As IList(Of Tuple(Of Long, Decimal, String)),
                                     printedNumber As String,
                                     orderSheetId As Long,
                                     orderFatoraId As Long,
                                     actor As Long) As VelratoWorkOrderCardResult
        ' A transaction is required because the application lock below belongs to the transaction,
        ' and the numbering checks depend on that lock.
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")

        ' This exclusive, transaction-owned lock serializes creates until commit or rollback. A
        ' create waits up to 15000 ms, and any negative result raises error 51000, which aborts
        ' the save before an id is taken.
        VelratoStoreRepository.Exec(c, tx,
            "DECLARE @result int; EXEC @result=sys.sp_getapplock @Resource=N'Velrato.WorkOrder.Create',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=15000; IF @result<0 THROW 51000,N'WEB_WORK_ORDER_BUSY',1;")

        ' The new id is the identity produced by inserting a row into the number table. OUTPUT
        ' INTO a table variable captures it and the following SELECT returns it.
        Dim workOrderId As Long = Convert.ToInt64(VelratoStoreRepository.Scalar(c, tx,
            "DECLARE @ids TABLE(ID bigint); INSERT dbo.TblGarmetraAmalNo(SaveUser) OUTPUT INSERTED.GarmetraAmalID INTO @ids VALUES(@u); SELECT ID FROM @ids;",
            "@u", actor), Inv)
        ' A non-positive id is treated as a failure before anything is written to the header
        ' table.
        If workOrderId <= 0 Then Throw New InvalidOperationException("WEB_WORK_ORDER_NUMBER")

        Dim result As New VelratoWorkOrderCardResult() With {.WorkOrderId = workOrderId}

        Dim no As String = If(printedNumber, String.Empty).Trim()
        ' A blank printed number is generated. A supplied number is only checked against other
        ' work orders.
        If no = "" Then
            no = NextNumber(c, tx, workOrderId)
        ElseIf NumberUsed(c, tx, no, workOrderId) Then
            ' A duplicate supplied number does not stop the save. It is stored as given, and the
            ' duplicate is reported through this flag.
            result.NumberUsed = True
        End If

        ' Only numbers the client supplied are noted, and generated numbers skip this call. Since
        ' a non-blank printedNumber always trims to a non-blank value, the first test adds
        ' nothing.
        If no <> "" AndAlso Not String.IsNullOrWhiteSpace(printedNumber) Then
            SilaBranchNumbering.NoteArrived(c, tx, 0, "WO", no)
        End If
        result.DocumentNo = no

        ' The schema is read at run time, so whitelisted columns missing from this database are
        ' dropped instead of failing the insert.
        Dim columns As HashSet(Of String) = ExistingColumns(c, tx)
        Dim now As Date = Date.Now
        Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' A client value is kept only if its key is both whitelisted and an existing column. The
        ' values are inserted as given, without going through FieldValue.
        For Each pair As KeyValuePair(Of String, Object) In values
            If FieldOf(pair.Key) IsNot Nothing AndAlso columns.Contains(pair.Key) Then
                row(pair.Key) = If(pair.Value, DBNull.Value)
            End If
        Next

        ' The system columns are assigned after the client values, so they replace any client
        ' entry with the same key.
        row("GarmetraAmalID") = workOrderId
        row("DocumentType") = DocumentType
        row("DocumentNo") = no
        row("QaidID_GarmetraAmalCost") = 0L
        row("QaidID_GarmetraAmalClose") = 0L
        row("SaveUser") = actor
        ' The save stamp is split into a date-only value and a time-of-day value taken from one
        ' reading of the clock.
        row("SaveDate") = now.Date
        row("SaveTime") = now.TimeOfDay
        row("Del") = 0
        ' When DocumentDate is absent or null, it defaults to the save date.
        If Not row.ContainsKey("DocumentDate") OrElse IsDBNull(row("DocumentDate")) Then row("DocumentDate") = now.Date

        ' The order link is written only when both columns exist and orderFatoraId is positive.
        ' orderSheetId is stored only in that case.
        If orderFatoraId > 0 AndAlso columns.Contains("OrderFatoraID") AndAlso columns.Contains("OrderSheetID") Then
            row("OrderSheetID") = orderSheetId
            row("OrderFatoraID") = orderFatoraId
        End If

        ' The name is required after trimming. This check runs after the number-table insert, so
        ' removing that row depends on the caller rolling back the transaction.
        Dim name As String = If(row.ContainsKey("GarmetraAmalName") AndAlso Not IsDBNull(row("GarmetraAmalName")), Convert.ToString(row("GarmetraAmalName"), Inv).Trim(), "")
        If name = "" Then Throw New SilaWebRejection("WEB_NAME_REQUIRED", "work_order.GarmetraAmalName")

        ' This second filter removes system columns that this database lacks, such as either Qaid
        ' column, so the INSERT names only real columns.
        InsertRow(c, tx, "TblGarmetraAmal", row.Where(Function(p) columns.Contains(p.Key)).ToDictionary(Function(p) p.Key, Function(p) p.Value, StringComparer.OrdinalIgnoreCase))
        ' Cost lines are written after the header. A Nothing list writes no lines.
        WriteLines(c, tx, workOrderId, costLines)
        Return result
    End Function

    ''' <summary>
    ''' Applies current-field updates and replaces cost lines when their baselines are stale.
    ''' </summary>
    Public Shared Function UpdateWithin(c As SqlClient.SqlConnection,
                                       tx As SqlClient.SqlTransaction,
                                       workOrderId As Long,
                                       newValues As Dictionary(Of String, String),
                                       oldValues As Dictionary(Of String, String),
                                       newLines As List(Of String),
                                       oldLines As List(Of String),
                                       newCostLines As IList(Of Tuple(Of Long, Decimal, String)),
                                       actor As Long) As VelratoWorkOrderCardResult
        Dim result As New VelratoWorkOrderCardResult() With {.WorkOrderId = workOrderId}
        Dim currentFields As Dictionary(Of String, String) = Nothing
        Dim currentLines As List(Of String) = Nothing

        ' CurrentState also places the row lock, so every comparison below sees values that cannot
        ' change until the transaction ends.
        If Not CurrentState(c, tx, workOrderId, currentFields, currentLines) Then
            Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "work_order_id")
        End If

        ' The count is run through sp_executesql so the batch still compiles when OrderFatoraID
        ' does not exist, in which case it yields 0. A positive OrderFatoraID marks the order as
        ' delivered.
        Dim delivered As Boolean = Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
            "IF COL_LENGTH(N'dbo.TblGarmetraAmal',N'OrderFatoraID') IS NULL SELECT 0 ELSE EXEC sys.sp_executesql N'SELECT COUNT(*) FROM dbo.TblGarmetraAmal WHERE GarmetraAmalID=@w AND ISNULL(OrderFatoraID,0)>0',N'@w bigint',@w=@w",
            "@w", workOrderId), Inv) > 0

        Dim sets As New List(Of String)()
        Dim args As New List(Of Object)()
        ' args holds alternating name and value pairs, and i numbers the parameters @p0, @p1 and
        ' so on.
        Dim i As Integer = 0

        For Each pair As KeyValuePair(Of String, String) In newValues
            Dim f As VelratoWorkOrderCardField = FieldOf(pair.Key)
            If f Is Nothing OrElse Not currentFields.ContainsKey(f.Column) Then Continue For
            ' For a delivered order, changes to state and close date are dropped silently. They
            ' are neither applied nor counted as conflicts.
            If delivered AndAlso (f.Column = "GarmetraAmalState" OrElse f.Column = "GarmetraAmalDateClose") Then Continue For

            Dim newValue As String = If(pair.Value, String.Empty)
            Dim baseline As String = Nothing
            ' Without a client baseline, the current value is used as the baseline, so that field
            ' is written without any conflict check.
            If Not oldValues.TryGetValue(f.Column, baseline) Then baseline = currentFields(f.Column)

            ' A field already holding the new value is skipped even if the baseline is stale. For
            ' example, current "5", baseline "3" and new "5" is neither written nor a conflict.
            If String.Equals(currentFields(f.Column), newValue, StringComparison.Ordinal) Then Continue For
            ' If the stored value differs from the client's baseline, the field is reported by its
            ' caption and left unchanged, while the other fields are still applied.
            If Not String.Equals(currentFields(f.Column), If(baseline, String.Empty), StringComparison.Ordinal) Then
                result.Conflicts.Add(f.Caption)
                Continue For
            End If

            Dim p As String = "@p" & i.ToString(Inv)
            ' The column name comes from the whitelist entry, not from the client key, and the
            ' value goes through a parameter.
            sets.Add("[" & f.Column & "]=" & p)
            args.Add(p)
            ' Malformed text such as "1,5" for a number throws here, which ends the update before
            ' anything is executed.
            args.Add(FieldValue(f.Type, newValue))
            i += 1
        Next

        ' The audit columns are stamped only when at least one field changes.
        If sets.Count > 0 Then
            sets.Add("EditUser=@editUser")
            args.Add("@editUser")
            args.Add(actor)
            sets.Add("EditDate=@editDate")
            args.Add("@editDate")
            args.Add(Date.Now.Date)
            sets.Add("EditTime=@editTime")
            args.Add("@editTime")
            args.Add(Date.Now.TimeOfDay)
            args.Add("@w")
            args.Add(workOrderId)

            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblGarmetraAmal SET " & String.Join(",", sets.ToArray()) & " WHERE GarmetraAmalID=@w AND DocumentType=7777 AND ISNULL(Del,0)<>1", args.ToArray())
            ' The three audit assignments are subtracted, so two changed fields give five set
            ' entries and Applied increases by 2.
            result.Applied += sets.Count - 3
        End If

        ' Lines are compared as ordered lists of tokens. A Nothing newLines leaves the lines
        ' untouched.
        If newLines IsNot Nothing AndAlso Not newLines.SequenceEqual(currentLines) Then
            ' A Nothing oldLines skips the stale check, so the lines are replaced unconditionally.
            If oldLines IsNot Nothing AndAlso Not oldLines.SequenceEqual(currentLines) Then
                result.Conflicts.Add(LinesCaption)
            Else
                ' All lines are deleted and rewritten from newCostLines, and the tokens are used
                ' only for comparison. Both lists must therefore describe the same lines. Applied
                ' increases by 1 however many lines are written.
                VelratoStoreRepository.Exec(c, tx, "DELETE FROM dbo.TblGarmetraAmalAndTree WHERE GarmetraAmalID=@w", "@w", workOrderId)
                WriteLines(c, tx, workOrderId, newCostLines)
                result.Applied += 1
            End If
        End If

        ' The number is read again from the stored row. UpdateWithin never writes DocumentNo, so
        ' this is the existing number.
        result.DocumentNo = Convert.ToString(VelratoStoreRepository.Scalar(c, tx,
            "SELECT TOP(1) ISNULL(CONVERT(nvarchar(60),DocumentNo),N'') FROM dbo.TblGarmetraAmal WHERE GarmetraAmalID=@w ORDER BY IDNumber DESC", "@w", workOrderId), Inv)
        Return result
    End Function

    Public Shared Function DeleteSql(userText As String, at As Date, workOrderId As Long) As String
        ' userText is pasted into the statement as raw SQL text, while the date and time go in as
        ' quoted literals. The WHERE clause does not test Del, so running this on an already
        ' deleted row overwrites its delete stamp.
        Return "UPDATE TblGarmetraAmal SET Del=1, DeleteUser=" & userText & ", DeleteDate='" & at.ToString("yyyy-MM-dd", Inv) & "', DeleteTime='" & at.ToString("HH:mm:ss", Inv) & "' WHERE GarmetraAmalID=" & workOrderId.ToString(Inv) & " AND DocumentType=7777"
    End Function

    ''' <summary>
    ''' Deletes a live work order with the canonical soft-delete marker inside a caller transaction.
    ''' </summary>
    Public Shared Sub DeleteWithin(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, workOrderId As Long, actor As Long)
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        ' The numeric actor is formatted with the invariant culture so it forms a plain integer
        ' literal in the statement.
        VelratoStoreRepository.Exec(c, tx, DeleteSql(actor.ToString(Inv), Date.Now, workOrderId))
    End Sub

    Private Shared Sub WriteLines(c As SqlClient.SqlConnection,
                                  tx As SqlClient.SqlTransaction,
                                  workOrderId As Long,
                                  costLines As IList(Of Tuple(Of Long, Decimal, String)))
        ' A Nothing list writes nothing, which for an update leaves the order with no lines after
        ' the delete.
        If costLines Is Nothing Then Return

        For Each line As Tuple(Of Long, Decimal, String) In costLines
            ' Each line is a separate INSERT holding account, amount and note. CObj makes the If
            ' expression Object-typed so that a Nothing note is stored as NULL.
            VelratoStoreRepository.Exec(c, tx,
                "INSERT dbo.TblGarmetraAmalAndTree(GarmetraAmalID,AmalTreeID,AmalQema,AmalNote) VALUES(@w,@t,@q,@n)",
                "@w", workOrderId, "@t", line.Item1, "@q", line.Item2, "@n", If(CObj(line.Item3), DBNull.Value))
        Next
    End Sub

    Private Shared Sub InsertRow(c As SqlClient.SqlConnection,
                                 tx As SqlClient.SqlTransaction,
                                 table As String,
                                 values As Dictionary(Of String, Object))
        Dim cols As New List(Of String)()
        Dim pars As New List(Of String)()
        Dim args As New List(Of Object)()
        Dim i As Integer = 0

        For Each pair As KeyValuePair(Of String, Object) In values
            Dim p As String = "@p" & i.ToString(Inv)
            ' Column names are inserted into the SQL text inside brackets, so callers must pass
            ' only keys already checked against the whitelist or the schema. Each value gets its
            ' own parameter.
            cols.Add("[" & pair.Key & "]")
            pars.Add(p)
            args.Add(p)
            args.Add(If(pair.Value, DBNull.Value))
            i += 1
        Next

        VelratoStoreRepository.Exec(c, tx, "INSERT dbo." & table & "(" & String.Join(",", cols.ToArray()) & ") VALUES(" & String.Join(",", pars.ToArray()) & ")", args.ToArray())
    End Sub
End Class
