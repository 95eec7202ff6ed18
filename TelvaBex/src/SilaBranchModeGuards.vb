Imports System.Data.SqlClient

''' <summary>
''' Installs the branch guard marks after a seed or refresh: one TblSilaBranchGuard row (Id=1)
''' holding, per card family, the highest key that came from the company. Keys at or below a mark
''' are company cards that the branch triggers and SilaBranchMode refuse to change; -1 turns a
''' family off where its table is missing. Also makes the seed-touch table SilaBranchMode reads.
''' </summary>
Public NotInheritable Class SilaBranchModeGuards
    Implements ISilaBranchGuards

    ''' <summary>Mark column, table and key column of each guarded family.</summary>
    Private Shared ReadOnly Marks As String()() = {
        New String() {"TreeWatermark", "TblTree", "TreeID"},
        New String() {"ItemWatermark", "TblItem", "ItemID"},
        New String() {"WorkOrderWatermark", "TblGarmetraAmal", "GarmetraAmalID"},
        New String() {"CategoryWatermark", "TblItemCategory", "CategoryID"},
        New String() {"PartyWatermark", "TblParty", "PartyID"},
        New String() {"PartyLinkWatermark", "TblPartyLink", "LinkID"},
        New String() {"JardMemoWatermark", "TblItemJardMemo", "JardSessionID"}}

    Public Sub EnsureGuards(ByVal branchConnectionString As String) Implements ISilaBranchGuards.EnsureGuards
        Dim sql As New Text.StringBuilder(
            "IF OBJECT_ID(N'dbo.TblSilaBranchGuard',N'U') IS NULL CREATE TABLE dbo.TblSilaBranchGuard(Id tinyint NOT NULL CONSTRAINT PK_TblSilaBranchGuard PRIMARY KEY CONSTRAINT CK_TblSilaBranchGuard_Id CHECK(Id=1)); ")
        For Each mark In Marks
            sql.Append("IF COL_LENGTH(N'dbo.TblSilaBranchGuard',N'").Append(mark(0)).Append("') IS NULL ALTER TABLE dbo.TblSilaBranchGuard ADD ").Append(mark(0)).Append(" bigint NULL; ")
        Next
        sql.Append("IF NOT EXISTS(SELECT 1 FROM dbo.TblSilaBranchGuard WHERE Id=1) INSERT dbo.TblSilaBranchGuard(Id) VALUES(1); ")
        ' A mark is set once, while the copy still holds only company rows; a set mark is kept.
        For Each mark In Marks
            sql.Append("IF OBJECT_ID(N'dbo.").Append(mark(1)).Append("',N'U') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblSilaBranchGuard SET ").Append(mark(0)).
                Append("=(SELECT ISNULL(MAX(").Append(mark(2)).Append("),0) FROM dbo.").Append(mark(1)).Append(") WHERE Id=1 AND ").Append(mark(0)).Append(" IS NULL'; ")
            sql.Append("EXEC sys.sp_executesql N'UPDATE dbo.TblSilaBranchGuard SET ").Append(mark(0)).Append("=-1 WHERE Id=1 AND ").Append(mark(0)).Append(" IS NULL'; ")
        Next
        sql.Append(SilaBranchMode.CreateTouchTableSql)
        Using connection As New SqlConnection(branchConnectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Using command As New SqlCommand(sql.ToString(), connection, transaction) With {.CommandTimeout = 300}
                    command.ExecuteNonQuery()
                End Using
                transaction.Commit()
            End Using
        End Using
    End Sub
End Class
