' Inserts a cost-center row into dbo.TblTreeCost inside the caller's connection and transaction.
' When no number is supplied, it builds one from the newest existing row. After the insert, if the
' table now holds exactly one row and the settings column exists, it switches on the global
' UseCostCenters flag and clears the cached setting. The result carries the new ID, the number,
' the name, and whether the flag was switched on.
Option Strict On

Imports System.Globalization

Public NotInheritable Class SilaCostCenterEntryResult
    Public TreeCostID As Long
    Public TreeCostNo As String = ""
    Public TreeCostName As String = ""
    Public EnabledCostCenters As Boolean
End Class

Public NotInheritable Class SilaCostCenterEntryService
    Private Sub New()
    End Sub

    Public Shared Function SaveWebCostCenter(ByVal c As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal name As String, ByVal number As String, ByVal userNo As Long) As SilaCostCenterEntryResult
        If c Is Nothing OrElse tx Is Nothing Then Throw New ArgumentNullException("tx")
        Dim n As String = If(name, "").Trim()
        If n = "" Then Throw New ArgumentException("COST_CENTER_NAME_REQUIRED", "name")
        Dim no As String = If(number, "").Trim()
        If no = "" Then
            Dim last As Object
            ' UPDLOCK with HOLDLOCK keeps the read locked until the transaction ends, so a
            ' concurrent save taking the same lock waits instead of reading the same last number.
            Using cmd As New SqlClient.SqlCommand("SELECT TOP(1) TreeCostNo FROM dbo.TblTreeCost WITH(UPDLOCK,HOLDLOCK) ORDER BY TreeCostID DESC", c, tx)
                last = cmd.ExecuteScalar()
            End Using
            ' An empty table or a NULL number reaches NextNumber as an empty string.
            no = NextNumber(If(last Is Nothing OrElse IsDBNull(last), "", Convert.ToString(last, CultureInfo.InvariantCulture)))
        End If
        Dim now As Date = Date.Now
        Dim result As New SilaCostCenterEntryResult() With {.TreeCostNo = no, .TreeCostName = n}
        ' OUTPUT INTO a table variable still works if the table has enabled triggers, which a
        ' plain OUTPUT clause would not.
        Using cmd As New SqlClient.SqlCommand( _
            "DECLARE @created TABLE(ID bigint); " & _
            "INSERT dbo.TblTreeCost(TreeCostName,TreeCostNo,HideTreeCost,Del,SaveUser,SaveDate,SaveTime) " & _
            "OUTPUT INSERTED.TreeCostID INTO @created VALUES(@n,@no,0,0,@u,@d,@t); " & _
            "SELECT ID FROM @created;", c, tx)
            cmd.Parameters.Add("@n", SqlDbType.NVarChar, -1).Value = n
            ' If NextNumber yields an empty string, the number is stored as NULL.
            cmd.Parameters.Add("@no", SqlDbType.NVarChar, -1).Value = If(no <> "", CType(no, Object), CType(DBNull.Value, Object))
            cmd.Parameters.Add("@u", SqlDbType.BigInt).Value = userNo
            cmd.Parameters.Add("@d", SqlDbType.Date).Value = now.Date
            ' The time is cut to whole seconds, so milliseconds are dropped.
            cmd.Parameters.Add("@t", SqlDbType.Time).Value = New TimeSpan(now.Hour, now.Minute, now.Second)
            result.TreeCostID = Convert.ToInt64(cmd.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
        ' COUNT(*)=1 counts every row, deleted ones included, so only the very first cost center
        ' enables the feature. The UPDATE runs through sp_executesql so the batch still compiles
        ' when the column is missing.
        Using cmd As New SqlClient.SqlCommand( _
            "IF COL_LENGTH(N'dbo.TblProgSetting',N'UseCostCenters') IS NOT NULL " & _
            "AND (SELECT COUNT(*) FROM dbo.TblTreeCost)=1 " & _
            "EXEC sys.sp_executesql N'UPDATE TblProgSetting SET UseCostCenters=1 " & _
            "WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(UseCostCenters,0)=0'", c, tx)
            ' If the IF condition is false, no rows are affected, so this is false. It is also
            ' false when the flag was already 1.
            result.EnabledCostCenters = cmd.ExecuteNonQuery() > 0
        End Using
        If result.EnabledCostCenters Then
            Try
                ' Errors while invalidating the cache are swallowed so they cannot fail the save.
                VelratoReadOnlyDataLoader.InvalidateCachedKey(SilaCostCenterSettings.CacheKey)
            Catch
            End Try
        End If
        Return result
    End Function

    Friend Shared Function NextNumber(ByVal lastNumber As String) As String
        Return TelvaBexModule.GetNextSerial(If(lastNumber, ""))
    End Function
End Class
