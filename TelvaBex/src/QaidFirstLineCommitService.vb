' Shared helpers that write and check the header row of a journal entry in TblQaidNo; every query
' runs on the caller's connection and transaction, so the caller owns commit or rollback.
Partial Friend NotInheritable Class SilaQaidFirstLineCommitService
    ''' <summary>
    ''' Inserts one header row and returns its new QaidID, adding only the optional columns that
    ''' exist in the live schema; it returns 0 when the identity read gives nothing positive or the
    ''' follow-up ReminderTime edit fails.
    ''' </summary>
    Private Shared Function InsertHeader(ByVal connection As SqlClient.SqlConnection, ByVal transaction As SqlClient.SqlTransaction, ByVal request As SilaQaidFirstLineCommitRequest, ByVal qaidMalyID As Long, ByVal documentNo As String) As Long
        ' The new identity goes through OUTPUT into a table variable and comes back as the final
        ' SELECT; Del, DocumentWait and QaidDon are fixed at 0, 1 and 0 for every new header.
        Using command As New SqlClient.SqlCommand("DECLARE @saved TABLE(QaidID bigint); INSERT INTO TblQaidNo (DocumentType,DocumentID,DocumentDate,SaveUser,QaidNote,SaveDate,SaveTime,Del,DocumentWait,QaidDon,IsQaidFirst,DocumentNo,IsQaidLast,ShiftID,ReminderDate,ReminderNote,RolloverID) OUTPUT INSERTED.[QaidID] INTO @saved VALUES (@DocumentType,@DocumentID,@DocumentDate,@SaveUser,@QaidNote,@SaveDate,@SaveTime,0,1,0,@IsQaidFirst,@DocumentNo,@IsQaidLast,@ShiftID,@ReminderDate,@ReminderNote,@RolloverID); SELECT QaidID FROM @saved;", connection, transaction)
            Dim scopes As Integer
            ' Builds a bit mask: 1 when TblQaidNo has BranchID, 2 when TblQaid has it, so 3 means
            ' both tables carry the column.
            Using readScopes As New SqlClient.SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblQaidNo',N'BranchID') IS NULL THEN 0 ELSE 1 END + CASE WHEN COL_LENGTH(N'dbo.TblQaid',N'BranchID') IS NULL THEN 0 ELSE 2 END", connection, transaction)
                scopes = Convert.ToInt32(readScopes.ExecuteScalar())
            End Using
            ' A branch-scoped request needs both columns; with only one present (mask 1 or 2) the
            ' insert is refused rather than saving a half-scoped entry.
            If request.BranchID > 0 AndAlso scopes <> 3 Then Throw New InvalidOperationException("BRANCH_SCHEMA_REQUIRED")
            If (scopes And 1) <> 0 Then
                ' The trailing ") " and ");" anchor each replacement to the end of the column list
                ' and the end of the values list, so BranchID is appended in the same position in
                ' both.
                command.CommandText = command.CommandText.Replace(",RolloverID) ", ",RolloverID,BranchID) ").Replace(",@RolloverID);", ",@RolloverID,@BranchID);")
                ' When the column exists but the request has no branch (0 or below), NULL is
                ' stored.
                command.Parameters.Add("@BranchID", SqlDbType.BigInt).Value = If(request.BranchID > 0, DirectCast(request.BranchID, Object), DBNull.Value)
            End If
            command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = request.DocumentType
            command.Parameters.Add("@DocumentID", SqlDbType.BigInt).Value = qaidMalyID
            command.Parameters.Add("@DocumentDate", SqlDbType.Date).Value = request.DocumentDate.Date
            command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = request.SaveUser
            ' A Nothing note becomes an empty string before trimming; size -1 maps to
            ' nvarchar(max).
            command.Parameters.Add("@QaidNote", SqlDbType.NVarChar, -1).Value = If(request.QaidNote, "").Trim()
            command.Parameters.Add("@SaveDate", SqlDbType.Date).Value = request.SaveDate.Date
            command.Parameters.Add("@SaveTime", SqlDbType.Time).Value = request.SaveTime
            command.Parameters.Add("@IsQaidFirst", SqlDbType.BigInt).Value = request.IsQaidFirst
            command.Parameters.Add("@DocumentNo", SqlDbType.NVarChar, 100).Value = documentNo
            command.Parameters.Add("@IsQaidLast", SqlDbType.BigInt).Value = request.IsQaidLast
            command.Parameters.Add("@ShiftID", SqlDbType.BigInt).Value = request.ShiftID
            command.Parameters.Add("@ReminderDate", SqlDbType.Date).Value = If(request.ReminderDate.HasValue, DirectCast(request.ReminderDate.Value.Date, Object), DBNull.Value)
            command.Parameters.Add("@ReminderNote", SqlDbType.NVarChar, -1).Value = If(request.ReminderNote, "")
            command.Parameters.Add("@RolloverID", SqlDbType.BigInt).Value = request.RolloverID
            ' Classification is written only when positive and the column exists; otherwise the
            ' column is left to its database default.
            If request.DocumentClassification > 0 Then
                Dim hasClassification As Boolean
                Using existsCommand As New SqlClient.SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblQaidNo',N'DocumentClassification') IS NULL THEN 0 ELSE 1 END", connection, transaction)
                    hasClassification = Convert.ToInt32(existsCommand.ExecuteScalar()) = 1
                End Using
                If hasClassification Then
                    ' With no closing bracket in the pattern, this also matches text already
                    ' extended for BranchID. For example, ",RolloverID,BranchID)" becomes
                    ' ",RolloverID,DocumentClassification,BranchID)", and the values list shifts
                    ' the same way, so names and values stay aligned.
                    command.CommandText = command.CommandText.Replace(",RolloverID", ",RolloverID,DocumentClassification").Replace(",@RolloverID", ",@RolloverID,@DocumentClassification")
                    ' Values above 2 are clamped, so 5 is stored as 2.
                    command.Parameters.Add("@DocumentClassification", SqlDbType.TinyInt).Value = CByte(Math.Min(2, request.DocumentClassification))
                End If
            End If
            Dim qaidID = SilaQaidDocumentCommandService.ReadOneIdentity(command, "QaidID")
            If qaidID > 0 Then
                Dim header = SilaQaidDocumentCommandService.ReadManualHeader(connection, transaction, qaidID)
                ' ReminderTime is not in the INSERT. When the column exists, it is set afterwards
                ' as a header delta against a copy, so the unchanged header stays available as the
                ' baseline for the edit.
                If header.Columns.Contains("ReminderTime") Then
                    Dim edited = header.Copy()
                    edited.Rows(0)("ReminderTime") = If(request.ReminderTime.HasValue, DirectCast(request.ReminderTime.Value, Object), DBNull.Value)
                    Dim context = SilaQaidDocumentCommandService.ReadManual(connection, transaction, qaidID, request.DocumentType)
                    If context Is Nothing OrElse Not SilaQaidDocumentCommandService.ApplyHeaderDeltaWithin(connection, transaction, context, New SilaJournalHeaderEdit(header, header, edited)) Then Return 0
                End If
            End If
            Return qaidID
        End Using
    End Function
    ''' <summary>
    ''' Picks the document number in priority order: the trimmed caller value, then the numbering
    ''' allocator, then the next serial after the latest header of this type, and finally the
    ''' qaidMalyID as text.
    ''' </summary>
    Private Shared Function ResolveDocumentNo(ByVal connection As SqlClient.SqlConnection, ByVal transaction As SqlClient.SqlTransaction, ByVal documentType As Long, ByVal requestedDocumentNo As String, ByVal qaidMalyID As Long) As String
        Dim requested = If(requestedDocumentNo, "").Trim()
        If requested <> "" Then Return requested
        Dim allocated = VelratoDocumentNumbering.TryAllocate(connection, transaction, documentType, Nothing)
        If allocated IsNot Nothing Then Return allocated
        Dim previous As String
        ' UPDLOCK with HOLDLOCK keeps the read range locked until the transaction ends, so
        ' concurrent commits of the same type cannot both read the same last number.
        Using command As New SqlClient.SqlCommand("SELECT TOP(1) DocumentNo FROM TblQaidNo WITH (UPDLOCK,HOLDLOCK) WHERE DocumentType=@DocumentType ORDER BY QaidID DESC", connection, transaction)
            command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = documentType
            ' With no earlier header, the scalar is Nothing or DBNull and becomes an empty string
            ' here.
            previous = Convert.ToString(command.ExecuteScalar()).Trim()
        End Using
        previous = VelratoDocumentNumbering.LastSkippingMarked(connection, transaction, documentType, previous, 0)
        Dim serial = NextSerial(previous)
        ' An empty previous number leaves NextSerial empty, so the fallback is the qaidMalyID
        ' text, such as "4711".
        If serial = "" Then serial = qaidMalyID.ToString(Globalization.CultureInfo.InvariantCulture)
        Return serial
    End Function
    ''' <summary>
    ''' Adds one to the number by walking digits from the right with carry and leaving non-digit
    ''' characters in place. For example, "INV-009" gives "INV-010", and "1-9" gives "2-0" because
    ''' the carry passes over the dash.
    ''' </summary>
    Private Shared Function NextSerial(ByVal serial As String) As String
        If String.IsNullOrWhiteSpace(serial) Then Return ""
        Dim chars = serial.ToCharArray()
        For index = chars.Length - 1 To 0 Step -1
            If Char.IsDigit(chars(index)) Then
                If Globalization.CharUnicodeInfo.GetDecimalDigitValue(chars(index)) = 9 Then
                    ' A 9 becomes the zero of the same Unicode digit block, since decimal digits
                    ' are contiguous; the carry then moves left.
                    chars(index) = ChrW(AscW(chars(index)) - 9)
                Else
                    chars(index) = ChrW(AscW(chars(index)) + 1)
                    Return New String(chars)
                End If
            End If
        Next
        ' Reached when every digit carried ("99" becomes "00", then "100") or when there were no
        ' digits at all ("AB" becomes "1AB").
        Return "1" & New String(chars)
    End Function
    Private Shared Function HeaderMatches(ByVal connection As SqlClient.SqlConnection, ByVal transaction As SqlClient.SqlTransaction, ByVal documentType As Long, ByVal documentID As Long, ByVal qaidID As Long, ByVal numberTable As String) As Boolean
        ' True only for a still-waiting, undeleted header of the given type and document that also
        ' has a matching QaidMalyID row in the named table. A NULL DocumentWait counts as waiting,
        ' a NULL Del counts as not deleted, and closing brackets in the table name are doubled
        ' inside the bracket quoting.
        Using command As New SqlClient.SqlCommand("SELECT COUNT(1) FROM TblQaidNo WHERE QaidID=@QaidID AND DocumentType=@DocumentType AND DocumentID=@DocumentID AND ISNULL(DocumentWait,1)=1 AND ISNULL(Del,0)=0 AND EXISTS(SELECT 1 FROM [dbo].[" & numberTable.Replace("]", "]]") & "] WHERE QaidMalyID=@DocumentID)", connection, transaction)
            command.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidID
            command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = documentType
            command.Parameters.Add("@DocumentID", SqlDbType.BigInt).Value = documentID
            Return Convert.ToInt32(command.ExecuteScalar()) = 1
        End Using
    End Function
End Class
''' <summary>
''' Plain field container with no behavior; every member is a public-to-assembly field set and read
''' by other code.
''' </summary>
Friend NotInheritable Class SilaCashSettlementProposal
    Friend Header As SilaQaidFirstLineCommitRequest
    Friend First As VelratoQaidLineDraft
    Friend Sources As DataSet
    Friend Card As Boolean
    Friend CashAccount, IncomeAccount, BaseCurrency As Long
    Friend Remaining, ExpectedBalance As Decimal
    Friend UntilExclusive As Date?
    Friend OriginalNote, OverNote, ShortNote As String
    Friend Lines As List(Of VelratoQaidLineDraft)
End Class
