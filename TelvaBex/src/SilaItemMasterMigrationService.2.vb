' Builds the item master schema and moves legacy item data from session temp tables into it, with
' every statement running on the caller's connection and transaction. The schema methods add only
' what is missing. Fixed rows are then seeded, and groups and classifications are created from the
' #SilaLegacy stage tables. Their IDs are written back into #SilaLegacyItemStage and checked,
' codes are allocated, and the staged values are copied into TblItem. The data fixes this order:
' classifications need their groups, mapping needs both, and applying needs the mapped IDs, codes
' and new columns. Being # temp tables, the stage tables are visible only to the session that
' created them.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaItemMasterMigrationService

    ''' <summary>
    ''' Only missing tables are created, and existing tables are not altered. TblItemGroup is
    ''' created before TblItemClassification because the classification foreign key needs it.
    ''' </summary>
    Friend Shared Sub EnsureMasterTables(connection As SqlConnection, transaction As SqlTransaction, Optional includeLegacyDefinitions As Boolean = True)
        ' The unique index on (ParentCategoryID, CategoryName) treats NULLs as equal, so two
        ' top-level categories cannot share a name. CategoryCode must be unique across the whole
        ' table.
        If Not TableExists(connection, transaction, "TblItemCategory") Then
            ExecuteNonQuery(connection, transaction,
"CREATE TABLE dbo.TblItemCategory(
    CategoryID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblItemCategory PRIMARY KEY,
    CategoryCode nvarchar(30) NOT NULL,
    CategoryName nvarchar(200) NOT NULL,
    ParentCategoryID bigint NULL,
    CategoryTalabyaPrinter nvarchar(max) NULL,
    CategoryBarPrinter nvarchar(max) NULL,
    SortOrder int NOT NULL CONSTRAINT DF_TblItemCategory_SortOrder DEFAULT(0),
    IsActive bit NOT NULL CONSTRAINT DF_TblItemCategory_IsActive DEFAULT(1),
    IsSystem bit NOT NULL CONSTRAINT DF_TblItemCategory_IsSystem DEFAULT(0),
    SaveUser bigint NOT NULL CONSTRAINT DF_TblItemCategory_SaveUser DEFAULT(0),
    SaveDate date NULL,
    SaveTime time(7) NULL,
    EditUser bigint NULL,
    EditDate date NULL,
    EditTime time(7) NULL,
    DeleteUser bigint NULL,
    DeleteDate date NULL,
    DeleteTime time(7) NULL,
    Del bigint NOT NULL CONSTRAINT DF_TblItemCategory_Del DEFAULT(0),
    CONSTRAINT UQ_TblItemCategory_CategoryCode UNIQUE(CategoryCode),
    CONSTRAINT FK_TblItemCategory_Parent FOREIGN KEY(ParentCategoryID) REFERENCES dbo.TblItemCategory(CategoryID));
CREATE UNIQUE INDEX UX_TblItemCategory_ParentName ON dbo.TblItemCategory(ParentCategoryID,CategoryName);")
        End If
        ' With includeLegacyDefinitions False, neither the group nor the classification table is
        ' created, and EnsureItemColumns skips the matching columns.
        If includeLegacyDefinitions AndAlso Not TableExists(connection, transaction, "TblItemGroup") Then
            ExecuteNonQuery(connection, transaction,
"CREATE TABLE dbo.TblItemGroup(
    ItemGroupID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblItemGroup PRIMARY KEY,
    GroupCode nvarchar(30) NOT NULL,
    GroupName nvarchar(200) NOT NULL,
    IsActive bit NOT NULL CONSTRAINT DF_TblItemGroup_IsActive DEFAULT(1),
    IsSystem bit NOT NULL CONSTRAINT DF_TblItemGroup_IsSystem DEFAULT(0),
    SaveUser bigint NOT NULL CONSTRAINT DF_TblItemGroup_SaveUser DEFAULT(0),
    SaveDate date NULL,
    SaveTime time(7) NULL,
    EditUser bigint NULL,
    EditDate date NULL,
    EditTime time(7) NULL,
    DeleteUser bigint NULL,
    DeleteDate date NULL,
    DeleteTime time(7) NULL,
    Del bigint NOT NULL CONSTRAINT DF_TblItemGroup_Del DEFAULT(0),
    CONSTRAINT UQ_TblItemGroup_GroupCode UNIQUE(GroupCode),
    CONSTRAINT UQ_TblItemGroup_GroupName UNIQUE(GroupName));")
        End If
        ' Codes are unique table-wide, but names only within a group. The extra unique
        ' (ItemClassificationID, ItemGroupID) pair gives other tables a key they can reference
        ' with a composite foreign key that also pins the group.
        If includeLegacyDefinitions AndAlso Not TableExists(connection, transaction, "TblItemClassification") Then
            ExecuteNonQuery(connection, transaction,
"CREATE TABLE dbo.TblItemClassification(
    ItemClassificationID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblItemClassification PRIMARY KEY,
    ItemGroupID bigint NOT NULL,
    ClassificationCode nvarchar(30) NOT NULL,
    ClassificationName nvarchar(200) NOT NULL,
    IsActive bit NOT NULL CONSTRAINT DF_TblItemClassification_IsActive DEFAULT(1),
    IsSystem bit NOT NULL CONSTRAINT DF_TblItemClassification_IsSystem DEFAULT(0),
    SaveUser bigint NOT NULL CONSTRAINT DF_TblItemClassification_SaveUser DEFAULT(0),
    SaveDate date NULL,
    SaveTime time(7) NULL,
    EditUser bigint NULL,
    EditDate date NULL,
    EditTime time(7) NULL,
    DeleteUser bigint NULL,
    DeleteDate date NULL,
    DeleteTime time(7) NULL,
    Del bigint NOT NULL CONSTRAINT DF_TblItemClassification_Del DEFAULT(0),
    CONSTRAINT UQ_TblItemClassification_Code UNIQUE(ClassificationCode),
    CONSTRAINT UQ_TblItemClassification_GroupName UNIQUE(ItemGroupID,ClassificationName),
    CONSTRAINT UQ_TblItemClassification_ID_Group UNIQUE(ItemClassificationID,ItemGroupID),
    CONSTRAINT FK_TblItemClassification_Group FOREIGN KEY(ItemGroupID) REFERENCES dbo.TblItemGroup(ItemGroupID));")
        End If
        ' The filtered unique index allows at most one row with IsDefault=1, while any number of
        ' rows can be 0. DigitCount must be 1 to 50 and NextNumber non-negative.
        If Not TableExists(connection, transaction, "TblItemCodeSeries") Then
            ExecuteNonQuery(connection, transaction,
"CREATE TABLE dbo.TblItemCodeSeries(
    SeriesID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblItemCodeSeries PRIMARY KEY,
    SeriesCode nvarchar(30) NOT NULL,
    SeriesName nvarchar(200) NOT NULL,
    Prefix nvarchar(20) NOT NULL,
    Suffix nvarchar(20) NOT NULL,
    DigitCount int NOT NULL,
    NextNumber bigint NOT NULL,
    IsDefault bit NOT NULL CONSTRAINT DF_TblItemCodeSeries_IsDefault DEFAULT(0),
    AllowManual bit NOT NULL CONSTRAINT DF_TblItemCodeSeries_AllowManual DEFAULT(1),
    IsActive bit NOT NULL CONSTRAINT DF_TblItemCodeSeries_IsActive DEFAULT(1),
    IsSystem bit NOT NULL CONSTRAINT DF_TblItemCodeSeries_IsSystem DEFAULT(0),
    SaveUser bigint NOT NULL CONSTRAINT DF_TblItemCodeSeries_SaveUser DEFAULT(0),
    SaveDate date NULL,
    SaveTime time(7) NULL,
    EditUser bigint NULL,
    EditDate date NULL,
    EditTime time(7) NULL,
    DeleteUser bigint NULL,
    DeleteDate date NULL,
    DeleteTime time(7) NULL,
    Del bigint NOT NULL CONSTRAINT DF_TblItemCodeSeries_Del DEFAULT(0),
    CONSTRAINT UQ_TblItemCodeSeries_Code UNIQUE(SeriesCode),
    CONSTRAINT UQ_TblItemCodeSeries_Name UNIQUE(SeriesName),
    CONSTRAINT CK_TblItemCodeSeries_Digits CHECK(DigitCount BETWEEN 1 AND 50),
    CONSTRAINT CK_TblItemCodeSeries_NextNumber CHECK(NextNumber>=0));
CREATE UNIQUE INDEX UX_TblItemCodeSeries_OneDefault ON dbo.TblItemCodeSeries(IsDefault) WHERE IsDefault=1;")
        End If
        ' The primary key allows only one row per MigrationKey.
        If Not TableExists(connection, transaction, "TblSchemaMigration") Then
            ExecuteNonQuery(connection, transaction,
"CREATE TABLE dbo.TblSchemaMigration(
    MigrationKey nvarchar(100) NOT NULL CONSTRAINT PK_TblSchemaMigration PRIMARY KEY,
    ApplicationVersion nvarchar(100) NOT NULL,
    AppliedAt datetime2(7) NOT NULL,
    AppliedUser bigint NOT NULL,
    BackupPath nvarchar(1000) NULL,
    ItemCount int NOT NULL,
    GroupCount int NOT NULL,
    ClassificationCount int NOT NULL);")
        End If
    End Sub

    ''' <summary>
    ''' Each row is inserted if missing and then forced back to its fixed name and flags, so a rerun
    ''' undoes edits and soft deletes on these rows. NextNumber is only raised to 1, never lowered.
    ''' The filtered index allows one default series, so the update fails if a different series is
    ''' already the default.
    ''' </summary>
    Private Shared Sub EnsureProtectedMasterRows(connection As SqlConnection, transaction As SqlTransaction, appliedUser As Long)
        ' Codes are the lookup keys and the updates never rewrite them, and SaveUser and the save
        ' stamps are set only on insert. Example: a series at NextNumber 0 becomes 1 and one at 57
        ' keeps 57. ParentCategoryID is reset to NULL each time, so the category stays top-level.
        Using command As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.TblItemCategory WHERE CategoryCode=@CategoryCode)
 INSERT INTO dbo.TblItemCategory(CategoryCode,CategoryName,ParentCategoryID,SortOrder,IsActive,IsSystem,SaveUser,SaveDate,SaveTime,Del)
 VALUES(@CategoryCode,@CategoryName,NULL,0,1,1,@SaveUser,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0);

IF NOT EXISTS(SELECT 1 FROM dbo.TblItemCodeSeries WHERE SeriesCode=@SeriesCode)
 INSERT INTO dbo.TblItemCodeSeries(SeriesCode,SeriesName,Prefix,Suffix,DigitCount,NextNumber,IsDefault,AllowManual,IsActive,IsSystem,SaveUser,SaveDate,SaveTime,Del)
 VALUES(@SeriesCode,@SeriesName,N'ITM-',N'',6,1,1,1,1,1,@SaveUser,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0);

UPDATE dbo.TblItemCategory
 SET CategoryName=@CategoryName,ParentCategoryID=NULL,IsActive=1,IsSystem=1,Del=0
 WHERE CategoryCode=@CategoryCode;

UPDATE dbo.TblItemCodeSeries
 SET SeriesName=@SeriesName,Prefix=N'ITM-',Suffix=N'',DigitCount=6,
     IsDefault=1,AllowManual=1,IsActive=1,IsSystem=1,Del=0,
     NextNumber=CASE WHEN NextNumber<1 THEN 1 ELSE NextNumber END
 WHERE SeriesCode=@SeriesCode;", connection, transaction)
            ' The parameter lengths match the columns, 30 for codes and 200 for names.
            command.Parameters.Add("@CategoryCode", SqlDbType.NVarChar, 30).Value = UncategorizedCode
            command.Parameters.Add("@CategoryName", SqlDbType.NVarChar, 200).Value = UncategorizedName
            command.Parameters.Add("@SeriesCode", SqlDbType.NVarChar, 30).Value = DefaultSeriesCode
            command.Parameters.Add("@SeriesName", SqlDbType.NVarChar, 200).Value = DefaultSeriesName
            command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = appliedUser
            ' The four statements run as one batch on the caller's transaction.
            command.ExecuteNonQuery()
        End Using
        ' The unspecified group is created only when a staged item or memo line has a classification
        ' but no group. The temp table must already exist in this session, or the step is skipped.
        If TempTableExists(connection, transaction, "#SilaLegacyItemStage") AndAlso
           (ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM #SilaLegacyItemStage WHERE NormalizedGroup=N'' AND NormalizedClassification<>N''")) > 0 OrElse
            (TempTableExists(connection, transaction, "#SilaLegacyMemoLineStage") AndAlso
             ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM #SilaLegacyMemoLineStage WHERE NormalizedGroup=N'' AND NormalizedClassification<>N''")) > 0)) Then
            ' This uses the same insert-then-restore pattern as above, so a renamed or
            ' soft-deleted unspecified group gets its fixed name and active flags back.
            Using command As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.TblItemGroup WHERE GroupCode=@GroupCode)
 INSERT INTO dbo.TblItemGroup(GroupCode,GroupName,IsActive,IsSystem,SaveUser,SaveDate,SaveTime,Del)
 VALUES(@GroupCode,@GroupName,1,1,@SaveUser,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0);
UPDATE dbo.TblItemGroup
 SET GroupName=@GroupName,IsActive=1,IsSystem=1,Del=0
 WHERE GroupCode=@GroupCode;", connection, transaction)
                command.Parameters.Add("@GroupCode", SqlDbType.NVarChar, 30).Value = UnspecifiedGroupCode
                command.Parameters.Add("@GroupName", SqlDbType.NVarChar, 200).Value = UnspecifiedGroupName
                command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = appliedUser
                command.ExecuteNonQuery()
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Groups are inserted before classifications, because each classification joins TblItemGroup
    ''' by name to get its ItemGroupID. #SilaLegacyItemStage is always read, and the two flags
    ''' decide whether the group sheet and memo line stage tables are read at all.
    ''' </summary>
    Private Shared Sub InsertLegacyGroupsAndClassifications(connection As SqlConnection, transaction As SqlTransaction, appliedUser As Long, hasGroupSheetLegacyText As Boolean, hasMemoLineLegacyText As Boolean)
        ' SourceOrder ranks where a group name came from: 0 for items, 1 for the group sheet, 2
        ' for memo lines. EntityID is that source's own row ID.
        Dim groupSourceRows As String = If(hasGroupSheetLegacyText,
"
    UNION ALL
    SELECT NormalizedGroup,1,IDNumber
    FROM #SilaLegacyGroupSheetStage
    WHERE NormalizedGroup<>N''", "")
        Dim groupMemoRows As String = If(hasMemoLineLegacyText,
"
    UNION ALL
    SELECT NormalizedGroup,2,JardSessionLineID
    FROM #SilaLegacyMemoLineStage
    WHERE NormalizedGroup<>N''", "")
        ' Each distinct name keeps its lowest SourceOrder and, within it, its lowest EntityID, and
        ' these fix its code. Names already in TblItemGroup are dropped before numbering, so new
        ' codes leave no gaps. Example: if GRP-000004 is the highest numeric GRP- code, a name
        ' first seen on item 7 gets GRP-000005 before a name seen only on group sheet row 3, which
        ' gets GRP-000006. TRY_CONVERT ignores GRP- codes whose suffix is not numeric.
        Using groupCommand As New SqlCommand(";WITH GroupCandidates AS(
    SELECT NormalizedGroup AS GroupName,0 AS SourceOrder,ItemID AS EntityID
    FROM #SilaLegacyItemStage
    WHERE NormalizedGroup<>N''" & groupSourceRows & groupMemoRows & "
), DistinctGroups AS(
    SELECT GroupName,MIN(SourceOrder) AS FirstSourceOrder
    FROM GroupCandidates
    GROUP BY GroupName
), OrderedGroups AS(
    SELECT d.GroupName,d.FirstSourceOrder,MIN(c.EntityID) AS FirstEntityID
    FROM DistinctGroups d
    JOIN GroupCandidates c ON c.GroupName=d.GroupName AND c.SourceOrder=d.FirstSourceOrder
    GROUP BY d.GroupName,d.FirstSourceOrder
), NumberedGroups AS(
    SELECT GroupName,FirstSourceOrder,FirstEntityID,
           ISNULL((SELECT MAX(TRY_CONVERT(bigint,SUBSTRING(eg.GroupCode,5,30))) FROM dbo.TblItemGroup eg WHERE eg.GroupCode LIKE N'GRP-%'),0)+
           ROW_NUMBER() OVER(ORDER BY FirstSourceOrder,FirstEntityID,GroupName) AS CodeNumber
    FROM OrderedGroups o
    WHERE NOT EXISTS(SELECT 1 FROM dbo.TblItemGroup xg WHERE xg.GroupName=o.GroupName)
)
INSERT INTO dbo.TblItemGroup(GroupCode,GroupName,IsActive,IsSystem,SaveUser,SaveDate,SaveTime,Del)
SELECT N'GRP-'+RIGHT(N'000000'+CONVERT(nvarchar(20),CodeNumber),6),
       GroupName,1,0,@SaveUser,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0
FROM NumberedGroups n
WHERE NOT EXISTS(SELECT 1 FROM dbo.TblItemGroup g WHERE g.GroupName=n.GroupName)
ORDER BY FirstSourceOrder,FirstEntityID,GroupName;", connection, transaction)
            groupCommand.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = appliedUser
            groupCommand.ExecuteNonQuery()
        End Using
        ' Memo lines rank after items (source order 1) when classification pairs are ordered.
        Dim classificationMemoRows As String = If(hasMemoLineLegacyText,
"
    UNION ALL
    SELECT CASE WHEN s.NormalizedGroup=N'' THEN @UnspecifiedGroupName ELSE s.NormalizedGroup END,
           s.NormalizedClassification,1,s.JardSessionLineID
    FROM #SilaLegacyMemoLineStage s
    WHERE s.NormalizedClassification<>N''", "")
        ' Classification codes are numbered across all groups, not per group. The group sheet is
        ' not a classification source. A classification with no group is filed under the
        ' unspecified group by name. Only rows under that group are marked IsSystem.
        Using classificationCommand As New SqlCommand(";WITH ClassificationCandidates AS(
    SELECT CASE WHEN s.NormalizedGroup=N'' THEN @UnspecifiedGroupName ELSE s.NormalizedGroup END AS GroupName,
           s.NormalizedClassification AS ClassificationName,
           0 AS SourceOrder,s.ItemID AS EntityID
    FROM #SilaLegacyItemStage s
    WHERE s.NormalizedClassification<>N''" & classificationMemoRows & "
), ClassificationPairs AS(
    SELECT GroupName,ClassificationName,MIN(SourceOrder) AS FirstSourceOrder
    FROM ClassificationCandidates
    GROUP BY GroupName,ClassificationName
), OrderedPairs AS(
    SELECT p.GroupName,p.ClassificationName,p.FirstSourceOrder,MIN(c.EntityID) AS FirstEntityID
    FROM ClassificationPairs p
    JOIN ClassificationCandidates c
      ON c.GroupName=p.GroupName AND c.ClassificationName=p.ClassificationName
     AND c.SourceOrder=p.FirstSourceOrder
    GROUP BY p.GroupName,p.ClassificationName,p.FirstSourceOrder
), NumberedPairs AS(
    SELECT GroupName,ClassificationName,FirstSourceOrder,FirstEntityID,
           ISNULL((SELECT MAX(TRY_CONVERT(bigint,SUBSTRING(ec.ClassificationCode,5,30))) FROM dbo.TblItemClassification ec WHERE ec.ClassificationCode LIKE N'CLS-%'),0)+
           ROW_NUMBER() OVER(ORDER BY FirstSourceOrder,FirstEntityID,GroupName,ClassificationName) AS CodeNumber
    FROM OrderedPairs
)
INSERT INTO dbo.TblItemClassification(ItemGroupID,ClassificationCode,ClassificationName,IsActive,IsSystem,SaveUser,SaveDate,SaveTime,Del)
SELECT g.ItemGroupID,
       N'CLS-'+RIGHT(N'000000'+CONVERT(nvarchar(20),p.CodeNumber),6),
       p.ClassificationName,1,
       CASE WHEN g.GroupCode=@UnspecifiedGroupCode THEN 1 ELSE 0 END,
       @SaveUser,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0
FROM NumberedPairs p
JOIN dbo.TblItemGroup g ON g.GroupName=p.GroupName
WHERE NOT EXISTS(
    SELECT 1 FROM dbo.TblItemClassification c
    WHERE c.ItemGroupID=g.ItemGroupID AND c.ClassificationName=p.ClassificationName)
ORDER BY p.FirstSourceOrder,p.FirstEntityID,p.GroupName,p.ClassificationName;", connection, transaction)
            ' Unlike groups, pairs that already exist are numbered before the NOT EXISTS filter,
            ' so their numbers are used up and new codes can skip values. Example: with CLS-000010
            ' as the highest code, (Drinks, Cold) from item 3 already present and (Drinks, Hot)
            ' from item 5 new, Hot gets CLS-000012. A pair whose group name is not in TblItemGroup
            ' is dropped by the inner join, and ValidateStagedLegacyMappings reports it.
            classificationCommand.Parameters.Add("@UnspecifiedGroupName", SqlDbType.NVarChar, 200).Value = UnspecifiedGroupName
            classificationCommand.Parameters.Add("@UnspecifiedGroupCode", SqlDbType.NVarChar, 30).Value = UnspecifiedGroupCode
            classificationCommand.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = appliedUser
            classificationCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Order matters: the second update joins on the ItemGroupID set by the first. Items with
    ''' neither a group nor a classification keep NULL IDs.
    ''' </summary>
    Private Shared Sub MapLegacyStageToMasterIds(connection As SqlConnection, transaction As SqlTransaction)
        ' Groups are matched by exact name. An item with a classification but no group maps to the
        ' unspecified group, the same name used when its classification was inserted.
        ' Classifications are matched on both ItemGroupID and name, because one name can exist
        ' under several groups.
        Using command As New SqlCommand("UPDATE s
 SET ItemGroupID=g.ItemGroupID
FROM #SilaLegacyItemStage s
JOIN dbo.TblItemGroup g
  ON g.GroupName=CASE WHEN s.NormalizedGroup=N'' AND s.NormalizedClassification<>N''
                      THEN @UnspecifiedGroupName ELSE s.NormalizedGroup END
WHERE s.NormalizedGroup<>N'' OR s.NormalizedClassification<>N'';

UPDATE s
 SET ItemClassificationID=c.ItemClassificationID
FROM #SilaLegacyItemStage s
JOIN dbo.TblItemClassification c
  ON c.ItemGroupID=s.ItemGroupID AND c.ClassificationName=s.NormalizedClassification
WHERE s.NormalizedClassification<>N'';", connection, transaction)
            ' This passes the same unspecified group name as the insert step, so both steps
            ' resolve to one group row.
            command.Parameters.Add("@UnspecifiedGroupName", SqlDbType.NVarChar, 200).Value = UnspecifiedGroupName
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Only items that carry text are checked. An item with neither text passes with NULL IDs.
    ''' </summary>
    Private Shared Sub ValidateStagedLegacyMappings(connection As SqlConnection, transaction As SqlTransaction)
        ' The checks read only the stage table. Each failure throws with its code as the message
        ' and propagates to the caller, which passed in the transaction.
        If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM #SilaLegacyItemStage WHERE NormalizedGroup<>N'' AND ItemGroupID IS NULL")) <> 0 Then
            Throw New InvalidOperationException("ITEM_MASTER_GROUP_MAPPING_INCOMPLETE")
        End If
        ' An item with a classification but no group still needs both IDs, because its group is
        ' the unspecified one.
        If ToInteger(ExecuteScalar(connection, transaction,
            "SELECT COUNT(*) FROM #SilaLegacyItemStage WHERE NormalizedClassification<>N'' AND (ItemGroupID IS NULL OR ItemClassificationID IS NULL)")) <> 0 Then
            Throw New InvalidOperationException("ITEM_MASTER_CLASSIFICATION_MAPPING_INCOMPLETE")
        End If
    End Sub


    ''' <summary>
    ''' The columns are added as nullable, so ALTER succeeds on a populated table. Existing rows
    ''' stay NULL until the mappings are applied.
    ''' </summary>
    Friend Shared Sub EnsureItemColumns(connection As SqlConnection, transaction As SqlTransaction, Optional includeLegacyDefinitions As Boolean = True)
        ' Each column is checked on its own, so a partly updated TblItem gets only the columns it
        ' lacks.
        If Not ColumnExists(connection, transaction, "TblItem", "ItemCode") Then ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo.TblItem ADD ItemCode nvarchar(50) NULL;")
        If Not ColumnExists(connection, transaction, "TblItem", "ItemCategoryID") Then ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo.TblItem ADD ItemCategoryID bigint NULL;")
        If includeLegacyDefinitions AndAlso Not ColumnExists(connection, transaction, "TblItem", "ItemGroupID") Then ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo.TblItem ADD ItemGroupID bigint NULL;")
        If includeLegacyDefinitions AndAlso Not ColumnExists(connection, transaction, "TblItem", "ItemClassificationID") Then ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo.TblItem ADD ItemClassificationID bigint NULL;")
    End Sub

    ''' <summary>
    ''' Every staged item gets the lowest free code in ItemID order. Codes already present in
    ''' TblItem are skipped. Example: if ITM-000002 exists, items 10, 11 and 12 get ITM-000001,
    ''' ITM-000003 and ITM-000004. Numbers are zero-padded to six digits, and longer numbers are
    ''' used as is (ITM-1234567). At most 2N+1 candidates are generated for N staged items, and the
    ''' sys.all_objects cross join also caps the count. If too few candidates are free, the batch
    ''' throws ITEM_MASTER_CODE_ALLOCATION_INCOMPLETE.
    ''' </summary>
    Private Shared Sub AllocateLegacyItemCodes(connection As SqlConnection, transaction As SqlTransaction)
        ' After filling codes, the batch sets the next series number to one past the highest
        ' numeric ITM- suffix among staged and TblItem codes, stepping past any staged code that
        ' formats to that number. Example: staged ITM-000001, 000003 and 000004 with ITM-000002 in
        ' TblItem give 5, so SRS-000001 rises from 1 to 5, and a value already above 5 is kept.
        ' The THROW reaches the caller as a SqlException with number 51000.
        ExecuteNonQuery(connection, transaction,
"DECLARE @Needed int=(SELECT COUNT(*) FROM #SilaLegacyItemStage);
DECLARE @CandidateLimit int=@Needed+(SELECT COUNT(*) FROM #SilaLegacyItemStage)+1;
;WITH Numbers AS(
    SELECT TOP(@CandidateLimit)
           CONVERT(bigint,ROW_NUMBER() OVER(ORDER BY a.object_id,b.object_id)) AS NumberValue
    FROM sys.all_objects a CROSS JOIN sys.all_objects b
), CandidateCodes AS(
    SELECT NumberValue,
           N'ITM-'+CASE WHEN LEN(CONVERT(nvarchar(30),NumberValue))>=6
                        THEN CONVERT(nvarchar(30),NumberValue)
                        ELSE RIGHT(N'000000'+CONVERT(nvarchar(30),NumberValue),6) END AS CandidateCode
    FROM Numbers
), AvailableCodes AS(
    SELECT NumberValue,CandidateCode,
           ROW_NUMBER() OVER(ORDER BY NumberValue) AS AvailableOrder
    FROM CandidateCodes c
    WHERE NOT EXISTS(SELECT 1 FROM dbo.TblItem existing_item WHERE existing_item.ItemCode=c.CandidateCode)
), ItemsNeedingCodes AS(
    SELECT ItemID,ROW_NUMBER() OVER(ORDER BY ItemID) AS ItemOrder
    FROM #SilaLegacyItemStage
)
UPDATE s
 SET ItemCode=a.CandidateCode
FROM #SilaLegacyItemStage s
JOIN ItemsNeedingCodes n ON n.ItemID=s.ItemID
JOIN AvailableCodes a ON a.AvailableOrder=n.ItemOrder;

IF EXISTS(SELECT 1 FROM #SilaLegacyItemStage WHERE ItemCode IS NULL)
    THROW 51000,'ITEM_MASTER_CODE_ALLOCATION_INCOMPLETE',1;

DECLARE @NextNumber bigint=1+ISNULL((SELECT MAX(TRY_CONVERT(bigint,SUBSTRING(u.ItemCode,5,30))) FROM(
    SELECT ItemCode FROM #SilaLegacyItemStage
    UNION ALL
    SELECT ItemCode FROM dbo.TblItem WHERE ItemCode LIKE N'ITM-%') u),0);
WHILE EXISTS(
    SELECT 1 FROM #SilaLegacyItemStage
    WHERE ItemCode=N'ITM-'+CASE WHEN LEN(CONVERT(nvarchar(30),@NextNumber))>=6
                               THEN CONVERT(nvarchar(30),@NextNumber)
                               ELSE RIGHT(N'000000'+CONVERT(nvarchar(30),@NextNumber),6) END)
    SET @NextNumber=@NextNumber+1;
UPDATE dbo.TblItemCodeSeries
 SET NextNumber=CASE WHEN NextNumber<@NextNumber THEN @NextNumber ELSE NextNumber END
 WHERE SeriesCode=N'SRS-000001';")
    End Sub

    ''' <summary>
    ''' Every staged item is put into the default category. Its code, group and classification are
    ''' overwritten with the staged values, including NULLs. Items that are not staged are left
    ''' unchanged.
    ''' </summary>
    Private Shared Sub ApplyLegacyItemMappings(connection As SqlConnection, transaction As SqlTransaction)
        ' The default category is looked up by the literal code CAT-000001, and a missing row
        ' stops the batch with error 51000 before the UPDATE runs. The UPDATE writes all four
        ' columns that EnsureItemColumns adds, so they must exist for the batch to compile.
        ExecuteNonQuery(connection, transaction,
"DECLARE @CategoryID bigint=(SELECT CategoryID FROM dbo.TblItemCategory WHERE CategoryCode=N'CAT-000001');
IF @CategoryID IS NULL THROW 51000,'ITEM_MASTER_DEFAULT_CATEGORY_MISSING',1;

UPDATE i
 SET ItemCode=s.ItemCode,
     ItemCategoryID=@CategoryID,
     ItemGroupID=s.ItemGroupID,
     ItemClassificationID=s.ItemClassificationID
FROM dbo.TblItem i
JOIN #SilaLegacyItemStage s ON s.ItemID=i.ItemID;")
    End Sub

End Class
