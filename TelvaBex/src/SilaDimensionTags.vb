' Keeps project, branch and project-item tags consistent across invoice, movement-line and journal
' rows, and turns loose ID values into positive Long IDs or SQL text. Every member passes its
' input through ToId, so a missing, non-numeric, fractional or non-positive value becomes 0 and is
' then treated as absent. The Apply methods run on the caller's connection and transaction. Each
' of their updates is guarded by column-existence checks, so a database without a dimension column
' is left untouched for that dimension.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Public NotInheritable Class SilaDimensionTags

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns 0 for Nothing, DBNull, blank or unparsable text, zero, negatives, fractions and
    ''' values above Int64.MaxValue. Invariant parsing is tried first and the current culture only
    ''' as a fallback. For example, "1,234" gives 1234 because NumberStyles.Number allows thousands
    ''' separators, while "12.5" gives 0.
    ''' </summary>
    Public Shared Function ToId(value As Object) As Long
        If value Is Nothing OrElse IsDBNull(value) Then Return 0L
        Dim s As String = Convert.ToString(value, CultureInfo.InvariantCulture).Trim()
        If s.Length = 0 Then Return 0L
        Dim d As Decimal
        If Not Decimal.TryParse(s, NumberStyles.Number, CultureInfo.InvariantCulture, d) AndAlso
           Not Decimal.TryParse(s, NumberStyles.Number, CultureInfo.CurrentCulture, d) Then
            Return 0L
        End If
        ' Rejecting fractions here stops Convert.ToInt64 from silently rounding a value such as
        ' 7.6 up to 8.
        If d <= 0D OrElse d > Int64.MaxValue OrElse d <> Decimal.Truncate(d) Then Return 0L
        Return Convert.ToInt64(d)
    End Function

    ''' <summary>
    ''' Builds a leading-comma list for appending to existing text, and returns "" when no ID is
    ''' usable. ProjectItemID is written only alongside a project, so the inputs (0, 3, 9) yield ",
    ''' BranchID=3".
    ''' </summary>
    Public Shared Function QaidFragment(projectId As Object, Optional branchId As Object = Nothing, Optional projectItemId As Object = Nothing) As String
        Dim p As Long = ToId(projectId), b As Long = ToId(branchId), item As Long = ToId(projectItemId)
        Dim r As String = ""
        If p > 0 Then r &= ", ProjectID=" & p.ToString(CultureInfo.InvariantCulture)
        If b > 0 Then r &= ", BranchID=" & b.ToString(CultureInfo.InvariantCulture)
        If p > 0 AndAlso item > 0 Then r &= ", ProjectItemID=" & item.ToString(CultureInfo.InvariantCulture)
        Return r
    End Function

    ''' <summary>
    ''' The result has a leading AND and surrounding spaces, so it can be appended straight after an
    ''' existing WHERE clause. A missing project or a blank column name adds no condition at all.
    ''' </summary>
    Public Shared Function ProjectCondition(qualifiedColumn As String, projectId As Object) As String
        Dim p As Long = ToId(projectId)
        If p <= 0 OrElse String.IsNullOrWhiteSpace(qualifiedColumn) Then Return ""
        Return " AND " & qualifiedColumn & "=" & p.ToString(CultureInfo.InvariantCulture) & " "
    End Function

    ''' <summary>
    ''' A zero ID is stored as the literal NULL rather than as 0.
    ''' </summary>
    Public Shared Function SqlValue(value As Object) As String
        Dim n As Long = ToId(value)
        Return If(n > 0, n.ToString(CultureInfo.InvariantCulture), "NULL")
    End Function

    ''' <summary>
    ''' Skips the query when the ID is unusable, and reports any exception or null result as 0.
    ''' </summary>
    Public Shared Function WorkOrderProjectId(garmetraAmalId As Object) As Long
        Dim work As Long = ToId(garmetraAmalId)
        If work = 0 Then Return 0
        Try
            Return ToId(OBJ.GetValue("SELECT TOP(1) ISNULL(ProjectID,0) AS ProjectID FROM TblGarmetraAmal WHERE GarmetraAmalID=" & work.ToString(CultureInfo.InvariantCulture), "ProjectID"))
        Catch
            Return 0
        End Try
    End Function

    Public Shared Function WorkOrderProjectItemId(garmetraAmalId As Object) As Long
        Dim work As Long = ToId(garmetraAmalId)
        If work = 0 Then Return 0
        Try
            ' The column check returns 0 on databases without ProjectItemID. The inner query goes
            ' through sp_executesql, so it is compiled only once that column is known to exist.
            Return ToId(OBJ.GetValue("IF COL_LENGTH(N'dbo.TblGarmetraAmal',N'ProjectItemID') IS NULL SELECT CONVERT(bigint,0) AS ProjectItemID ELSE EXEC sp_executesql N'SELECT TOP(1) ISNULL(ProjectItemID,0) AS ProjectItemID FROM TblGarmetraAmal WHERE GarmetraAmalID=" & work.ToString(CultureInfo.InvariantCulture) & "'", "ProjectItemID"))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Copies the invoice header's ProjectID, then BranchID, then ProjectItemID down to movement
    ''' lines, journal rows or both, according to the flags. Each dimension runs in its own pass and
    ''' needs the column on all four tables, so a schema lacking one dimension still gets the other
    ''' two.
    ''' </summary>
    Public Shared Sub ApplyInvoiceDimensions(connection As SqlConnection, transaction As SqlTransaction, invoice As Long, sheet As Long, movementLines As Boolean, journal As Boolean)
        If invoice <= 0 OrElse sheet <= 0 OrElse Not (movementLines OrElse journal) Then Return
        Dim sql As New StringBuilder()
        ' A header value of 0 or NULL is written as NULL. The ISNULL inequality skips rows that
        ' already match, so running the method again changes nothing.
        If movementLines Then sql.Append("UPDATE h SET ProjectID=NULLIF(ISNULL(f.ProjectID,0),0) FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND ISNULL(h.ProjectID,0)<>ISNULL(f.ProjectID,0); ")
        If journal Then sql.Append("UPDATE q SET ProjectID=NULLIF(ISNULL(f.ProjectID,0),0) FROM dbo.TblQaid q JOIN dbo.TblFatora f ON f.FatoraID=q.DocumentID AND f.DocumentType=q.DocumentType WHERE q.DocumentID=@invoice AND q.DocumentType=@sheet AND ISNULL(q.ProjectID,0)<>ISNULL(f.ProjectID,0); UPDATE n SET ProjectID=NULLIF(ISNULL(f.ProjectID,0),0) FROM dbo.TblQaidNo n JOIN dbo.TblFatora f ON f.QaidID=n.QaidID AND f.FatoraID=n.DocumentID AND f.DocumentType=n.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND ISNULL(n.ProjectID,0)<>ISNULL(f.ProjectID,0); ")
        Dim branchSql As String, itemSql As String
        ' The statement is sent as an sp_executesql parameter so it is compiled only after the
        ' COL_LENGTH checks pass.
        Using cmd As New SqlCommand("IF COL_LENGTH(N'dbo.TblFatora',N'ProjectID') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraHaraka',N'ProjectID') IS NOT NULL AND COL_LENGTH(N'dbo.TblQaid',N'ProjectID') IS NOT NULL AND COL_LENGTH(N'dbo.TblQaidNo',N'ProjectID') IS NOT NULL AND EXISTS(SELECT 1 FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet) EXEC sys.sp_executesql @sql,N'@invoice bigint,@sheet bigint',@invoice,@sheet;", connection, transaction)
            cmd.Parameters.Add("@sql", SqlDbType.NVarChar, -1).Value = sql.ToString() : cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice : cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet : cmd.ExecuteNonQuery()
        End Using
        ' Plain text replacement swaps every occurrence of ProjectID, in the joins and filters
        ' too. The built statements must therefore name no other column containing that text.
        branchSql = sql.ToString().Replace("ProjectID", "BranchID")
        Using cmd As New SqlCommand("IF COL_LENGTH(N'dbo.TblFatora',N'BranchID') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraHaraka',N'BranchID') IS NOT NULL AND COL_LENGTH(N'dbo.TblQaid',N'BranchID') IS NOT NULL AND COL_LENGTH(N'dbo.TblQaidNo',N'BranchID') IS NOT NULL AND EXISTS(SELECT 1 FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet) EXEC sys.sp_executesql @sql,N'@invoice bigint,@sheet bigint',@invoice,@sheet;", connection, transaction)
            cmd.Parameters.Add("@sql", SqlDbType.NVarChar, -1).Value = branchSql : cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice : cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet : cmd.ExecuteNonQuery()
        End Using
        itemSql = sql.ToString().Replace("ProjectID", "ProjectItemID")
        Using cmd As New SqlCommand("IF COL_LENGTH(N'dbo.TblFatora',N'ProjectItemID') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraHaraka',N'ProjectItemID') IS NOT NULL AND COL_LENGTH(N'dbo.TblQaid',N'ProjectItemID') IS NOT NULL AND COL_LENGTH(N'dbo.TblQaidNo',N'ProjectItemID') IS NOT NULL AND EXISTS(SELECT 1 FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet) EXEC sys.sp_executesql @sql,N'@invoice bigint,@sheet bigint',@invoice,@sheet;", connection, transaction)
            cmd.Parameters.Add("@sql", SqlDbType.NVarChar, -1).Value = itemSql : cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice : cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet : cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Fills the invoice's ProjectID from the work order only when the invoice has none and the
    ''' work order has a positive one. It then pushes the header's project, branch and item values
    ''' to movement lines only, leaving journal rows unchanged.
    ''' </summary>
    Public Shared Sub ApplyWorkOrderProjectToInvoice(connection As SqlConnection, transaction As SqlTransaction, invoice As Long, sheet As Long, workOrder As Long)
        If invoice <= 0 OrElse sheet <= 0 OrElse workOrder <= 0 Then Return
        Using cmd As New SqlCommand("IF COL_LENGTH(N'dbo.TblFatora',N'ProjectID') IS NOT NULL AND COL_LENGTH(N'dbo.TblGarmetraAmal',N'ProjectID') IS NOT NULL EXEC sys.sp_executesql N'UPDATE f SET ProjectID=a.ProjectID FROM dbo.TblFatora f JOIN dbo.TblGarmetraAmal a ON a.GarmetraAmalID=@work WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND ISNULL(f.ProjectID,0)=0 AND ISNULL(a.ProjectID,0)>0',N'@invoice bigint,@sheet bigint,@work bigint',@invoice,@sheet,@work;", connection, transaction)
            cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice : cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet : cmd.Parameters.Add("@work", SqlDbType.BigInt).Value = workOrder : cmd.ExecuteNonQuery()
        End Using
        ApplyInvoiceDimensions(connection, transaction, invoice, sheet, True, False)
    End Sub

    ''' <summary>
    ''' Returns the OBJ.SqlCommand result, or "" when nothing runs. A zero project proceeds only
    ''' while SilaDimensionUi.ProjectsEnabled() is true, and then clears ProjectID to NULL. The item
    ''' is forced to 0 whenever there is no project.
    ''' </summary>
    Public Shared Function SyncQaidNoProject(qaidId As Object, projectId As Object, Optional projectItemId As Object = Nothing) As String
        Dim qaid As Long = ToId(qaidId), project As Long = ToId(projectId)
        Dim item As Long = If(project > 0, ToId(projectItemId), 0L)
        If qaid = 0 Then Return ""
        If project = 0 AndAlso Not SilaDimensionUi.ProjectsEnabled() Then Return ""
        Dim qaidText As String = qaid.ToString(CultureInfo.InvariantCulture)
        Dim head As String = "UPDATE TblQaidNo SET ProjectID=" & SqlValue(project) & " WHERE QaidID=" & qaidText & " AND ISNULL(ProjectID,0)<>" & project.ToString(CultureInfo.InvariantCulture)
        ' Omitting projectItemId leaves ProjectItemID alone. Passing any value rewrites it, even
        ' DBNull, which parses to 0 and is stored as NULL.
        If projectItemId Is Nothing Then Return OBJ.SqlCommand(head, False)
        Return OBJ.SqlCommand(head & "; IF COL_LENGTH(N'dbo.TblQaidNo',N'ProjectItemID') IS NOT NULL EXEC sp_executesql N'UPDATE TblQaidNo SET ProjectItemID=" & SqlValue(item) & " WHERE QaidID=" & qaidText & " AND ISNULL(ProjectItemID,0)<>" & item.ToString(CultureInfo.InvariantCulture) & "'", False)
    End Function

    ''' <summary>
    ''' Follows the same pattern for branches: a zero branch clears BranchID only while
    ''' SilaBranchSession.Active() is true. TblQaid is added to the update only when both the
    ''' document type and the document ID are positive.
    ''' </summary>
    Public Shared Function SyncQaidBranch(qaidId As Object, documentType As Object, documentId As Object, branchId As Object) As String
        Dim qaid As Long = ToId(qaidId), branch As Long = ToId(branchId)
        If qaid = 0 Then Return ""
        If branch = 0 AndAlso Not SilaBranchSession.Active() Then Return ""
        Dim qaidText As String = qaid.ToString(CultureInfo.InvariantCulture), branchText As String = branch.ToString(CultureInfo.InvariantCulture)
        Dim parts As String = "UPDATE TblQaidNo SET BranchID=" & SqlValue(branch) & " WHERE QaidID=" & qaidText & " AND ISNULL(BranchID,0)<>" & branchText
        Dim kind As Long = ToId(documentType), document As Long = ToId(documentId)
        If kind > 0 AndAlso document > 0 Then
            parts &= "; UPDATE TblQaid SET BranchID=" & SqlValue(branch) & " WHERE DocumentType=" & kind.ToString(CultureInfo.InvariantCulture) & " AND DocumentID=" & document.ToString(CultureInfo.InvariantCulture) & " AND QaidID=" & qaidText & " AND ISNULL(BranchID,0)<>" & branchText
        End If
        Return OBJ.SqlCommand(parts, False)
    End Function

End Class
