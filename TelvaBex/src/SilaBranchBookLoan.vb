' Lends every non-deleted sheet of a branch and clears those loan marks again when the branch
' returns or is restored. Lend reads the sheet ids and the branch name inside one transaction,
' then passes them to VelratoDocumentNumbering.LendBooks on the same connection and transaction
' before committing. Return and AfterBranchRestore both call Clear, which blanks LoanTo and
' LoanUtc for the branch without a transaction. Both SQL batches run their statement only when
' dbo.TblSheet has LoanTo and BranchID columns, so on a database without them they do nothing.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>تطبيق ISilaBranchBookLoan</summary>
Public NotInheritable Class SilaBranchBookLoan
    Implements ISilaBranchBookLoan

    ''' <summary>
    ''' The inner query goes through sp_executesql so the batch still compiles when the columns are
    ''' absent. The branch name is repeated on every row and comes back empty when no TblBranch row
    ''' matches.
    ''' </summary>
    Private Const BooksSql As String =
        "SET NOCOUNT ON; " &
        "IF COL_LENGTH(N'dbo.TblSheet',N'LoanTo') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet',N'BranchID') IS NOT NULL " &
        "EXEC sys.sp_executesql N'" &
        "SELECT s.SheetID,LTRIM(RTRIM(ISNULL((SELECT TOP(1) b.BranchName FROM dbo.TblBranch b WHERE b.BranchID=@b),N''''))) AS BranchName " &
        "FROM dbo.TblSheet s WHERE s.BranchID=@b AND ISNULL(s.Del,0)<>1', N'@b bigint', @b=@b;"

    ''' <summary>
    ''' Only rows whose trimmed LoanTo is non-empty are updated, so sheets that are not on loan are
    ''' left untouched.
    ''' </summary>
    Private Const ClearSql As String =
        "SET NOCOUNT ON; " &
        "IF COL_LENGTH(N'dbo.TblSheet',N'LoanTo') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet',N'BranchID') IS NOT NULL " &
        "EXEC sys.sp_executesql N'" &
        "UPDATE dbo.TblSheet SET LoanTo=NULL, LoanUtc=NULL " &
        "WHERE BranchID=@b AND LEN(LTRIM(RTRIM(ISNULL(LoanTo,N''''))))>0', N'@b bigint', @b=@b;"

    Public Sub Lend(companyConnectionString As String, branchId As Long, branchName As String) _
        Implements ISilaBranchBookLoan.Lend
        ' A blank connection string or a non-positive branch id returns silently without touching
        ' the database.
        If String.IsNullOrWhiteSpace(companyConnectionString) OrElse branchId <= 0 Then Return
        Using cn As New SqlConnection(companyConnectionString)
            cn.Open()
            Using tx As SqlTransaction = cn.BeginTransaction()
                Dim ids As New List(Of Long)
                Dim name = If(branchName, "").Trim()
                Using cmd As New SqlCommand(BooksSql, cn, tx)
                    cmd.Parameters.Add("@b", SqlDbType.BigInt).Value = branchId
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            ids.Add(Convert.ToInt64(r.GetValue(0), CultureInfo.InvariantCulture))
                            ' A name passed by the caller wins. Otherwise the first row's
                            ' BranchName is taken, and later rows only add ids.
                            If name = "" Then
                                name = Convert.ToString(r.GetValue(1), CultureInfo.InvariantCulture).Trim()
                            End If
                        End While
                    End Using
                End Using
                ' When the branch has no sheets, LendBooks is skipped, but the empty transaction
                ' is still committed.
                If ids.Count > 0 Then
                    ' If neither the caller nor TblBranch gives a name, the id's digits are used;
                    ' for example, branch 42 becomes "42". The name is then cut to 100 characters
                    ' and trimmed again.
                    If name = "" Then name = branchId.ToString(CultureInfo.InvariantCulture)
                    If name.Length > 100 Then name = name.Substring(0, 100).Trim()
                    VelratoDocumentNumbering.LendBooks(cn, tx, ids, name)
                End If
                ' If anything throws before this line, disposing tx rolls back the reads and any
                ' changes made by LendBooks.
                tx.Commit()
            End Using
        End Using
    End Sub

    Public Sub [Return](companyConnectionString As String, branchId As Long) _
        Implements ISilaBranchBookLoan.[Return]
        Clear(companyConnectionString, branchId)
    End Sub

    Public Sub AfterBranchRestore(branchConnectionString As String, branchId As Long) _
        Implements ISilaBranchBookLoan.AfterBranchRestore
        Clear(branchConnectionString, branchId)
    End Sub

    Private Shared Sub Clear(connectionString As String, branchId As Long)
        If String.IsNullOrWhiteSpace(connectionString) OrElse branchId <= 0 Then Return
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(ClearSql, cn)
                cmd.Parameters.Add("@b", SqlDbType.BigInt).Value = branchId
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
