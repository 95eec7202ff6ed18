' Reads and maintains item categories, item code series and stores in a SQL Server database
' through shared methods. Every write except SaveCategoryWithinTransaction passes a lambda to
' ExecuteWrite. ExecuteWrite opens a Serializable transaction, runs the lambda and commits only
' when it returns a successful VelratoItemMasterSaveResult. Most lambdas first take a per-entity
' application lock, re-read the affected rows with UPDLOCK,HOLDLOCK, validate, and then insert or
' update. Rule violations come back as result objects with a status and a message key, while lock
' timeouts, exhausted code space, missing arguments and other database errors are thrown. Optional
' columns are detected at run time and the SQL text is built to match them.
Option Strict On

Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' The class has only shared members and a private constructor, so no instances exist. Its only
''' state outside the database is the shared probe cache below.
''' </summary>
Public NotInheritable Class VelratoItemMasterDataService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' These are the sizes given to the nvarchar parameters for codes and names. ValidateName also
    ''' rejects any name longer than MaximumMasterNameLength before SQL runs.
    ''' </summary>
    Private Const MaximumMasterCodeLength As Integer = 30
    Private Const MaximumMasterNameLength As Integer = 200
    ''' <summary>
    ''' SaveCodeSeries enforces this limit on the trimmed prefix and suffix. Two affixes at the
    ''' limit take 40 characters, which leaves 10 for the number inside the 50-character cap checked
    ''' by ValidateCodeSeries.
    ''' </summary>
    Private Const MaximumSeriesAffixLength As Integer = 20
    ''' <summary>
    ''' AcquireCodeLock passes these names to sp_getapplock. Each entity kind has its own resource.
    ''' Category writers queue behind each other, as do series writers and store writers, but the
    ''' three kinds never wait on one another through these locks.
    ''' </summary>
    Private Const CategoryCodeLockResource As String = "Velrato:ItemMaster:CategoryCode"
    Private Const SeriesCodeLockResource As String = "Velrato:ItemMaster:SeriesCode"
    Private Const StoreLockResource As String = "Velrato:ItemMaster:Store"
    ''' <summary>
    ''' This set caches schema probes that answered positively, keyed by server, database and probe
    ''' name (see ProbeKey). Only presence is cached. A missing column is probed again on every
    ''' call, so a column added later is noticed without a restart. A column seen once stays
    ''' recorded as present for the life of the process. Access is guarded by SyncLock on the set
    ''' itself.
    ''' </summary>
    Private Shared ReadOnly PresentColumnProbes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Checks that a series can produce codes of at most 50 characters. The length is the prefix,
    ''' plus the wider of DigitCount and the current next number's width, plus the suffix; null
    ''' affixes count as empty. Example: prefix "IT-" (3), no suffix, DigitCount 6 and NextNumber
    ''' 1234567 (7 digits) give 3 + 7 + 0 = 10, which passes. A 20-character prefix and suffix with
    ''' DigitCount 11 give 51, which fails with CodeTooLong.
    ''' </summary>
    Public Shared Function ValidateCodeSeries(ByVal prefix As String, ByVal suffix As String,
        ByVal digitCount As Integer, ByVal nextNumber As Long) As VelratoItemCodeSeriesValidationResult
        ' DigitCount must lie in 1..50. It is tested first, so a bad count is reported even when
        ' the next number is also invalid.
        If digitCount < 1 OrElse digitCount > 50 Then
            Return VelratoItemCodeSeriesValidationResult.Failure(
                SilaItemCodeSeriesValidationStatus.DigitCountInvalid,
                "ITEM_CODE_SERIES_DIGIT_COUNT_INVALID")
        End If

        Dim normalizedPrefix As String = If(prefix, "")
        Dim normalizedSuffix As String = If(suffix, "")
        If nextNumber <= 0 Then
            Return VelratoItemCodeSeriesValidationResult.Failure(
                SilaItemCodeSeriesValidationStatus.NextNumberInvalid,
                "ITEM_CODE_SERIES_NEXT_NUMBER_INVALID")
        End If
        ' This is the width of the next number as plain invariant digits. Math.Max on the next
        ' line covers numbers that have outgrown the padding. For example, DigitCount 4 with
        ' NextNumber 12345 is measured as 5.
        Dim nextNumberWidth As Integer = nextNumber.ToString(CultureInfo.InvariantCulture).Length
        If normalizedPrefix.Length + Math.Max(digitCount, nextNumberWidth) + normalizedSuffix.Length > 50 Then
            Return VelratoItemCodeSeriesValidationResult.Failure(
                SilaItemCodeSeriesValidationStatus.CodeTooLong,
                "ITEM_CODE_SERIES_CODE_TOO_LONG")
        End If
        Return VelratoItemCodeSeriesValidationResult.Success()
    End Function

    ''' <summary>
    ''' Returns the non-deleted category tree flattened in display order, each row carrying its full
    ''' name path and a dotted hierarchy code. The recursion starts from live roots and descends
    ''' only through live parents, so a live child under a deleted parent is not returned. Inactive
    ''' rows are filtered after the recursion, so an inactive parent still contributes its name to
    ''' the paths of its active children.
    ''' </summary>
    Public Shared Function LoadCategories(ByVal connectionString As String,
        Optional ByVal includeInactive As Boolean = False) As List(Of VelratoItemCategoryLookup)
        Dim result As New List(Of VelratoItemCategoryLookup)()
        Using connection As New SqlConnection(RequireConnectionString(connectionString))
            connection.Open()
            ' Optional columns are probed so the same SELECT works on databases without them.
            ' Missing printer or series columns are replaced by typed NULLs. This keeps the column
            ' positions fixed, so the reader below uses ordinals 9 to 11 either way.
            Dim hasPrinterColumns As Boolean = HasCategoryPrinterColumns(connection, Nothing)
            Dim printerProjection As String = If(hasPrinterColumns,
                " c.CategoryTalabyaPrinter,c.CategoryBarPrinter,",
                " CAST(NULL AS nvarchar(max)) AS CategoryTalabyaPrinter,CAST(NULL AS nvarchar(max)) AS CategoryBarPrinter,")
            Dim hasSeriesColumn As Boolean = HasCategorySeriesColumn(connection, Nothing)
            Dim seriesProjection As String = If(hasSeriesColumn,
                " c.ItemCodeSeriesID,",
                " CAST(NULL AS bigint) AS ItemCodeSeriesID,")
            ' ROW_NUMBER runs over every table row before Del is filtered, so deleted siblings
            ' still take a number. Example: siblings with CategoryID 4, 9 and 15 under a parent
            ' coded 2 get 2.1, 2.2 and 2.3, even if 9 is deleted. SortPath pads each level to nine
            ' digits. Under the binary collation in ORDER BY, 000000002 then sorts before
            ' 000000010, whereas 2 and 10 as plain text would not.
            Using command As New SqlCommand(";WITH NumberedCategories AS(
SELECT *,ROW_NUMBER() OVER(PARTITION BY ParentCategoryID ORDER BY CategoryID) AS SiblingNumber
FROM dbo.TblItemCategory),
CategoryPath AS(
SELECT c.CategoryID,c.CategoryCode,c.CategoryName,c.ParentCategoryID,c.SortOrder,c.IsActive,
c.IsSystem," & printerProjection & seriesProjection & "
CAST(c.CategoryName AS nvarchar(max)) AS FullPath,
CAST(c.SiblingNumber AS nvarchar(max)) AS HierarchyCode,
CAST(RIGHT(N'000000000'+CONVERT(nvarchar(20),c.SiblingNumber),9) AS nvarchar(max)) AS SortPath
FROM NumberedCategories c WHERE c.ParentCategoryID IS NULL AND c.Del=0
UNION ALL
SELECT c.CategoryID,c.CategoryCode,c.CategoryName,c.ParentCategoryID,c.SortOrder,c.IsActive,
c.IsSystem," & printerProjection & seriesProjection & "
CAST(p.FullPath+N' / '+c.CategoryName AS nvarchar(max)),
CAST(p.HierarchyCode+N'.'+CONVERT(nvarchar(20),c.SiblingNumber) AS nvarchar(max)),
CAST(p.SortPath+N'.'+RIGHT(N'000000000'+CONVERT(nvarchar(20),c.SiblingNumber),9) AS nvarchar(max))
FROM NumberedCategories c INNER JOIN CategoryPath p ON p.CategoryID=c.ParentCategoryID
WHERE c.Del=0)
SELECT CategoryID,CategoryCode,CategoryName,ParentCategoryID,FullPath,SortOrder,IsActive,
IsSystem,HierarchyCode,
ISNULL(CategoryTalabyaPrinter,N'') AS CategoryTalabyaPrinter,
ISNULL(CategoryBarPrinter,N'') AS CategoryBarPrinter,
ISNULL(ItemCodeSeriesID,0) AS ItemCodeSeriesID
FROM CategoryPath WHERE (@IncludeInactive=1 OR IsActive=1)
ORDER BY SortPath COLLATE Latin1_General_BIN,CategoryID OPTION(MAXRECURSION 32767);", connection)
                ' The bit parameter False returns only rows with IsActive=1, and True skips that
                ' filter. The recursion hint allows trees up to 32767 levels deep before SQL
                ' Server stops the query.
                command.Parameters.Add("@IncludeInactive", SqlDbType.Bit).Value = includeInactive
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        ' Ordinals follow the final SELECT list. ISNULL there guarantees non-null
                        ' printer strings and a numeric series ID, so only ParentCategoryID needs
                        ' a null check. A zero ItemCodeSeriesID means none is stored or the column
                        ' is absent.
                        result.Add(New VelratoItemCategoryLookup() With {
                            .CategoryID = reader.GetInt64(0),
                            .CategoryCode = reader.GetString(1),
                            .CategoryName = reader.GetString(2),
                            .ParentCategoryID = ReadNullableInt64(reader, 3),
                            .FullPath = reader.GetString(4),
                            .SortOrder = reader.GetInt32(5),
                            .IsActive = reader.GetBoolean(6),
                            .IsSystem = reader.GetBoolean(7),
                            .HierarchyCode = reader.GetString(8),
                            .TalabyaPrinter = reader.GetString(9),
                            .BarPrinter = reader.GetString(10),
                            .ItemCodeSeriesID = reader.GetInt64(11)
                        })
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Returns non-deleted code series ordered by name, code and ID, with inactive ones only on
    ''' request. Every column is read with typed getters and no null checks, so these columns are
    ''' expected to hold values in every row.
    ''' </summary>
    Public Shared Function LoadCodeSeries(ByVal connectionString As String,
        Optional ByVal includeInactive As Boolean = False) As List(Of VelratoItemCodeSeriesLookup)
        Dim result As New List(Of VelratoItemCodeSeriesLookup)()
        Using connection As New SqlConnection(RequireConnectionString(connectionString))
            connection.Open()
            Using command As New SqlCommand("SELECT SeriesID,SeriesCode,SeriesName,Prefix,Suffix,
DigitCount,NextNumber,IsDefault,AllowManual,IsActive,IsSystem
FROM dbo.TblItemCodeSeries WHERE Del=0 AND (@IncludeInactive=1 OR IsActive=1)
ORDER BY SeriesName,SeriesCode,SeriesID", connection)
                command.Parameters.Add("@IncludeInactive", SqlDbType.Bit).Value = includeInactive
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        result.Add(New VelratoItemCodeSeriesLookup() With {
                            .SeriesID = reader.GetInt64(0),
                            .SeriesCode = reader.GetString(1),
                            .SeriesName = reader.GetString(2),
                            .Prefix = reader.GetString(3),
                            .Suffix = reader.GetString(4),
                            .DigitCount = reader.GetInt32(5),
                            .NextNumber = reader.GetInt64(6),
                            .IsDefault = reader.GetBoolean(7),
                            .AllowManual = reader.GetBoolean(8),
                            .IsActive = reader.GetBoolean(9),
                            .IsSystem = reader.GetBoolean(10)
                        })
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Inserts or updates a category in its own serializable transaction. Name checks run before
    ''' any connection is opened. Code allocation, parent, cycle, duplicate and series checks all
    ''' happen in SaveCategoryCore under the category app lock. A unique-key violation from the
    ''' database becomes a duplicate result instead of an exception. By the time the Catch body
    ''' runs, ExecuteWrite's Using blocks have disposed the uncommitted transaction.
    ''' </summary>
    Public Shared Function SaveCategory(ByVal value As VelratoItemCategoryLookup,
        ByVal connectionString As String, Optional ByVal saveUser As Long = 0) As VelratoItemMasterSaveResult
        If value Is Nothing Then
            Return InvalidResult("ITEM_CATEGORY_REQUIRED")
        End If
        ' The caller's code is trimmed here, but SaveCategoryCore replaces it. New categories get
        ' an allocated number and existing ones keep their stored code, so a category code cannot
        ' be chosen or changed through this method.
        Dim code As String = NormalizeCode(value.CategoryCode)
        Dim name As String = NormalizeName(value.CategoryName)
        Dim nameValidation As VelratoItemMasterSaveResult = ValidateName(name, "ITEM_CATEGORY")
        If nameValidation IsNot Nothing Then Return nameValidation
        Try
            Return ExecuteWrite(connectionString, Function(connection, transaction)
                                                      Return SaveCategoryCore(value, code, name, connection, transaction, saveUser)
                                                  End Function)
        Catch ex As SqlException When IsDuplicate(ex)
            Return DuplicateFromException(ex, "ITEM_CATEGORY")
        End Try
    End Function

    ''' <summary>
    ''' Does the same work as SaveCategory, but inside a transaction the caller owns. Nothing is
    ''' committed here even on success, so the caller must commit or roll back according to the
    ''' result. The category app lock is owned by that transaction and is held until the caller ends
    ''' it.
    ''' </summary>
    Public Shared Function SaveCategoryWithinTransaction(ByVal value As VelratoItemCategoryLookup,
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        Optional ByVal saveUser As Long = 0) As VelratoItemMasterSaveResult
        ' Both arguments are required. A null connection also raises ArgumentNullException, with
        ' transaction as the parameter name.
        If connection Is Nothing OrElse transaction Is Nothing Then
            Throw New ArgumentNullException("transaction")
        End If
        If value Is Nothing Then Return InvalidResult("ITEM_CATEGORY_REQUIRED")
        Dim code As String = NormalizeCode(value.CategoryCode)
        Dim name As String = NormalizeName(value.CategoryName)
        Dim nameValidation As VelratoItemMasterSaveResult = ValidateName(name, "ITEM_CATEGORY")
        If nameValidation IsNot Nothing Then Return nameValidation
        Try
            Return SaveCategoryCore(value, code, name, connection, transaction, saveUser)
        Catch ex As SqlException When IsDuplicate(ex)
            Return DuplicateFromException(ex, "ITEM_CATEGORY")
        End Try
    End Function

    ''' <summary>
    ''' The steps run in a fixed order. The app lock comes first, so code allocation, the checks and
    ''' the write are serialized against other category writers. Reads use UPDLOCK,HOLDLOCK so that
    ''' checked rows stay as they were until the write. Each rule failure returns a result rather
    ''' than throwing; under ExecuteWrite that leads to a rollback, and in the within-transaction
    ''' path the caller decides.
    ''' </summary>
    Private Shared Function SaveCategoryCore(ByVal value As VelratoItemCategoryLookup, ByVal code As String,
        ByVal name As String, ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal saveUser As Long) As VelratoItemMasterSaveResult
        AcquireCodeLock(connection, transaction, CategoryCodeLockResource)
        ' New rows (ID zero or negative) get the next numeric code. The code is read with locks
        ' while the app lock is held, so two concurrent inserts are not given the same number.
        If value.CategoryID <= 0 Then
            code = AllocateNextCategoryCode(connection, transaction)
        End If
        ' A null ParentCategoryID makes the category a root and skips this check. A supplied
        ' parent must be a positive ID of an active, non-deleted category. An inactive parent is
        ' refused even when the row already sits under it.
        If value.ParentCategoryID IsNot Nothing AndAlso (value.ParentCategoryID.Value <= 0 OrElse
                Not IsActiveRow(connection, transaction, "TblItemCategory", "CategoryID", value.ParentCategoryID.Value)) Then
            Return InvalidResult("ITEM_CATEGORY_PARENT_INVALID")
        End If
        Dim hasSeriesColumn As Boolean = HasCategorySeriesColumn(connection, transaction)
        Dim existing As DataRow = Nothing
        If value.CategoryID > 0 Then
            ' The series column is selected only when it exists. The later
            ' existing.IsNull("ItemCodeSeriesID") is therefore reached only when hasSeriesColumn
            ' is True.
            existing = LoadRow(connection, transaction, "SELECT CategoryCode,CategoryName,ParentCategoryID,IsActive,IsSystem" &
                If(hasSeriesColumn, ",ItemCodeSeriesID", "") & " FROM dbo.TblItemCategory WITH (UPDLOCK,HOLDLOCK) WHERE CategoryID=@ID AND Del=0", value.CategoryID)
            If existing Is Nothing Then Return NotFoundResult("ITEM_CATEGORY_NOT_FOUND", value.CategoryID)
            ' Existing rows keep their stored code, and the UPDATE below never sets CategoryCode.
            code = Convert.ToString(existing("CategoryCode"), CultureInfo.InvariantCulture)
            ' System categories may still have their printers, sort order and series changed.
            ' Their name, compared case-insensitively by SameText, and their parent must stay the
            ' same, and they cannot be made inactive. Example: renaming General to GENERAL passes,
            ' while General 2 is refused.
            If Convert.ToBoolean(existing("IsSystem")) Then
                If Not SameText(name, Convert.ToString(existing("CategoryName"))) OrElse
                        Not NullableLongEquals(value.ParentCategoryID, existing("ParentCategoryID")) OrElse
                        Not value.IsActive Then
                    Return ProtectedResult("ITEM_CATEGORY_PROTECTED", value.CategoryID)
                End If
            End If
            ' Only existing rows can form a cycle, because a new row has no descendants yet. The
            ' parent is refused when it is the category itself or anywhere in its subtree.
            If value.ParentCategoryID IsNot Nothing AndAlso
                    CategoryWouldCycle(connection, transaction, value.CategoryID, value.ParentCategoryID.Value) Then
                Return InvalidResult("ITEM_CATEGORY_CYCLE", value.CategoryID)
            End If
        End If
        ' This runs after the parent and cycle checks, so those errors are reported first. See
        ' FindCategoryDuplicate for which rows count as duplicates.
        Dim duplicateResult As VelratoItemMasterSaveResult = FindCategoryDuplicate(
            connection, transaction, value.CategoryID, code, name, value.ParentCategoryID)
        If duplicateResult IsNot Nothing Then Return duplicateResult
        ' Negative series IDs are treated as zero. Both the INSERT and UPDATE branches store zero
        ' as NULL.
        Dim seriesID As Long = Math.Max(0L, value.ItemCodeSeriesID)
        If hasSeriesColumn AndAlso seriesID > 0 Then
            Dim existingSeriesID As Long = If(existing Is Nothing _
                    OrElse existing.IsNull("ItemCodeSeriesID"), 0L,
                Convert.ToInt64(existing("ItemCodeSeriesID"), CultureInfo.InvariantCulture))
            ' A series is validated only when it differs from the stored one. Re-saving a category
            ' whose series has since been stopped therefore still works, while a new or changed
            ' series must be active and not deleted. Without the column, the requested series is
            ' ignored.
            If seriesID <> existingSeriesID AndAlso
                    Not IsActiveRow(connection, transaction, "TblItemCodeSeries", "SeriesID", seriesID) Then
                Return InvalidResult("ITEM_CATEGORY_SERIES_INVALID", value.CategoryID)
            End If
        End If
        Dim hasPrinterColumns As Boolean = HasCategoryPrinterColumns(connection, transaction)
        If value.CategoryID <= 0 Then
            ' The column list and the value list are built from the same two flags, which keeps
            ' them in step. OUTPUT goes into a table variable and is selected afterwards, a form
            ' SQL Server accepts even when the target table has enabled triggers. IsSystem is
            ' always inserted as 0.
            Using command As New SqlCommand("DECLARE @Inserted TABLE(ID bigint);
INSERT dbo.TblItemCategory(CategoryCode,CategoryName,ParentCategoryID," &
                If(hasPrinterColumns, "CategoryTalabyaPrinter,CategoryBarPrinter,", "") &
                If(hasSeriesColumn, "ItemCodeSeriesID,", "") & "
SortOrder,IsActive,IsSystem,SaveUser,SaveDate,SaveTime,Del)
OUTPUT INSERTED.CategoryID INTO @Inserted
VALUES(@Code,@Name,@ParentID," &
                If(hasPrinterColumns, "@TalabyaPrinter,@BarPrinter,", "") &
                If(hasSeriesColumn, "@SeriesID,", "") & "@SortOrder,
@IsActive,0,@SaveUser,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0);
SELECT ID FROM @Inserted;", connection, transaction)
                AddCodeName(command, code, name)
                AddNullableLong(command, "@ParentID", value.ParentCategoryID)
                If hasPrinterColumns Then
                    AddCategoryPrinter(command, "@TalabyaPrinter", value.TalabyaPrinter)
                    AddCategoryPrinter(command, "@BarPrinter", value.BarPrinter)
                End If
                If hasSeriesColumn Then
                    ' Zero becomes Nothing here, and AddNullableLong then sends it as NULL.
                    AddNullableLong(command, "@SeriesID", If(seriesID <= 0, CType(Nothing, Long?), seriesID))
                End If
                command.Parameters.Add("@SortOrder", SqlDbType.Int).Value = value.SortOrder
                command.Parameters.Add("@IsActive", SqlDbType.Bit).Value = value.IsActive
                command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = saveUser
                ' ExecuteScalar returns the single ID from @Inserted. Returning Saved with that ID
                ' is what lets ExecuteWrite commit.
                Return VelratoItemMasterSaveResult.Saved(Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture))
            End Using
        Else
            ' CategoryCode and IsSystem are left out of the SET list, so an update never changes
            ' them. Only the current, non-deleted row with this ID is touched.
            Using command As New SqlCommand("UPDATE dbo.TblItemCategory SET CategoryName=@Name,
ParentCategoryID=@ParentID," &
                If(hasPrinterColumns, "CategoryTalabyaPrinter=@TalabyaPrinter,CategoryBarPrinter=@BarPrinter,", "") &
                If(hasSeriesColumn, "ItemCodeSeriesID=@SeriesID,", "") & "SortOrder=@SortOrder,IsActive=@IsActive,
EditUser=@SaveUser,EditDate=CONVERT(date,SYSDATETIME()),
EditTime=CONVERT(time(7),SYSDATETIME()) WHERE CategoryID=@ID AND Del=0", connection, transaction)
                command.Parameters.Add("@Name", SqlDbType.NVarChar, MaximumMasterNameLength).Value = name
                AddNullableLong(command, "@ParentID", value.ParentCategoryID)
                If hasPrinterColumns Then
                    AddCategoryPrinter(command, "@TalabyaPrinter", value.TalabyaPrinter)
                    AddCategoryPrinter(command, "@BarPrinter", value.BarPrinter)
                End If
                If hasSeriesColumn Then
                    AddNullableLong(command, "@SeriesID", If(seriesID <= 0, CType(Nothing, Long?), seriesID))
                End If
                command.Parameters.Add("@SortOrder", SqlDbType.Int).Value = value.SortOrder
                command.Parameters.Add("@IsActive", SqlDbType.Bit).Value = value.IsActive
                command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = saveUser
                command.Parameters.Add("@ID", SqlDbType.BigInt).Value = value.CategoryID
                ' Any row count other than one returns NotFound. That is a failure result, so the
                ' surrounding transaction is rolled back rather than committed.
                If command.ExecuteNonQuery() <> 1 Then Return NotFoundResult("ITEM_CATEGORY_NOT_FOUND", value.CategoryID)
            End Using
            Return VelratoItemMasterSaveResult.Saved(value.CategoryID)
        End If
    End Function

    ''' <summary>
    ''' Inserts or updates an item code series. Field checks run first, without a connection: the
    ''' name, trimmed affixes of at most 20 characters each, the rules of ValidateCodeSeries, and
    ''' that a default series is active. The database work then runs in one serializable transaction
    ''' under the series app lock. Saving a series as default clears the flag on every other series.
    ''' </summary>
    Public Shared Function SaveCodeSeries(ByVal value As VelratoItemCodeSeriesLookup,
        ByVal connectionString As String, Optional ByVal saveUser As Long = 0) As VelratoItemMasterSaveResult
        If value Is Nothing Then Return InvalidResult("ITEM_CODE_SERIES_REQUIRED")
        Dim requestedCode As String = NormalizeCode(value.SeriesCode)
        Dim name As String = NormalizeName(value.SeriesName)
        ' Affixes are only trimmed, unlike names, which go through NormalizeName. A null prefix or
        ' suffix becomes an empty string.
        Dim prefix As String = (If(value.Prefix, "")).Trim()
        Dim suffix As String = (If(value.Suffix, "")).Trim()
        Dim nameValidation As VelratoItemMasterSaveResult = ValidateName(name, "ITEM_CODE_SERIES")
        If nameValidation IsNot Nothing Then Return nameValidation
        If prefix.Length > MaximumSeriesAffixLength OrElse suffix.Length > MaximumSeriesAffixLength Then
            Return InvalidResult("ITEM_CODE_SERIES_AFFIX_TOO_LONG", value.SeriesID)
        End If
        Dim validation As VelratoItemCodeSeriesValidationResult =
            ValidateCodeSeries(prefix, suffix, value.DigitCount, value.NextNumber)
        If Not validation.IsValid Then Return InvalidResult(validation.Message, value.SeriesID)
        ' A series cannot be both default and inactive. This combination is refused before any
        ' database access.
        If value.IsDefault AndAlso Not value.IsActive Then
            Return InvalidResult("ITEM_CODE_SERIES_DEFAULT_INACTIVE", value.SeriesID)
        End If
        Try
            Return ExecuteWrite(connectionString, Function(connection, transaction)
                                                      AcquireCodeLock(connection, transaction, SeriesCodeLockResource)
                                                      Dim existing As DataRow = Nothing
                                                      If value.SeriesID > 0 Then
                                                          existing = LoadRow(connection, transaction, "SELECT SeriesCode,SeriesName,IsDefault,IsActive,IsSystem
FROM dbo.TblItemCodeSeries WITH (UPDLOCK,HOLDLOCK)
WHERE SeriesID=@ID AND Del=0", value.SeriesID)
                                                          If existing Is Nothing Then Return NotFoundResult("ITEM_CODE_SERIES_NOT_FOUND", value.SeriesID)
                                                          ' Existing series keep their stored code. The UPDATE
                                                          ' below neither references @Code nor sets
                                                          ' SeriesCode.
                                                          requestedCode = Convert.ToString(existing("SeriesCode"), CultureInfo.InvariantCulture)
                                                          ' System series may change their affixes, digits,
                                                          ' next number and flags. Their name, compared
                                                          ' case-insensitively, and their active state must
                                                          ' stay as stored.
                                                          If Convert.ToBoolean(existing("IsSystem")) AndAlso
                                                                  (Not SameText(name, Convert.ToString(existing("SeriesName"))) OrElse
                                                                  Not value.IsActive) Then
                                                              Return ProtectedResult("ITEM_CODE_SERIES_PROTECTED", value.SeriesID)
                                                          End If
                                                          ' The default flag cannot be removed directly from
                                                          ' the current default. It moves only when another
                                                          ' series is saved as default, which clears this one,
                                                          ' or through StopCodeSeries.
                                                          If Convert.ToBoolean(existing("IsDefault")) AndAlso Not value.IsDefault Then
                                                              Return InvalidResult("ITEM_CODE_SERIES_DEFAULT_REQUIRED", value.SeriesID)
                                                          End If
                                                      End If
                                                      If value.SeriesID <= 0 Then
                                                          ' New series get the next SRS- code under the lock.
                                                          ' The code requested by the caller is never used for
                                                          ' an insert.
                                                          requestedCode = AllocateNextSeriesCode(connection, transaction)
                                                      End If
                                                      ' Code and name are checked against every other row,
                                                      ' deleted or not, because FindSimpleDuplicate
                                                      ' applies no Del filter.
                                                      Dim duplicateResult As VelratoItemMasterSaveResult = FindSimpleDuplicate(connection, transaction,
                                                          "TblItemCodeSeries", "SeriesID", value.SeriesID, "SeriesCode", requestedCode,
                                                          "SeriesName", name, "ITEM_CODE_SERIES")
                                                      If duplicateResult IsNot Nothing Then Return duplicateResult
                                                      ' The other defaults are cleared before the insert
                                                      ' or update. For a new series @ID is zero or
                                                      ' negative, so every current default is cleared. If
                                                      ' the write then fails, the rollback in ExecuteWrite
                                                      ' restores them.
                                                      If value.IsDefault Then
                                                          Using clear As New SqlCommand("UPDATE dbo.TblItemCodeSeries SET IsDefault=0,
EditUser=@SaveUser,EditDate=CONVERT(date,SYSDATETIME()),
EditTime=CONVERT(time(7),SYSDATETIME()) WHERE IsDefault=1 AND SeriesID<>@ID AND Del=0", connection, transaction)
                                                              clear.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = saveUser
                                                              clear.Parameters.Add("@ID", SqlDbType.BigInt).Value = value.SeriesID
                                                              clear.ExecuteNonQuery()
                                                          End Using
                                                      End If
                                                      If value.SeriesID <= 0 Then
                                                          ' IsSystem is inserted as 0, so this method never
                                                          ' creates a system series.
                                                          Using command As New SqlCommand("INSERT dbo.TblItemCodeSeries(SeriesCode,SeriesName,
Prefix,Suffix,DigitCount,NextNumber,IsDefault,AllowManual,IsActive,IsSystem,SaveUser,SaveDate,SaveTime,Del)
OUTPUT INSERTED.SeriesID VALUES(@Code,@Name,@Prefix,@Suffix,@DigitCount,@NextNumber,
@IsDefault,@AllowManual,@IsActive,0,@SaveUser,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0)", connection, transaction)
                                                              AddSeriesParameters(command, requestedCode, name, prefix, suffix, value, saveUser)
                                                              Return VelratoItemMasterSaveResult.Saved(Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture))
                                                          End Using
                                                      Else
                                                          Using command As New SqlCommand("UPDATE dbo.TblItemCodeSeries SET SeriesName=@Name,
Prefix=@Prefix,Suffix=@Suffix,DigitCount=@DigitCount,NextNumber=@NextNumber,
IsDefault=@IsDefault,AllowManual=@AllowManual,IsActive=@IsActive,EditUser=@SaveUser,
EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME())
WHERE SeriesID=@ID AND Del=0", connection, transaction)
                                                              ' Passing includeCode False leaves out @Code, which
                                                              ' this UPDATE does not reference.
                                                              AddSeriesParameters(command, Nothing, name, prefix, suffix, value, saveUser, False)
                                                              command.Parameters.Add("@ID", SqlDbType.BigInt).Value = value.SeriesID
                                                              If command.ExecuteNonQuery() <> 1 Then Return NotFoundResult("ITEM_CODE_SERIES_NOT_FOUND", value.SeriesID)
                                                          End Using
                                                          Return VelratoItemMasterSaveResult.Saved(value.SeriesID)
                                                      End If
                                                  End Function)
        Catch ex As SqlException When IsDuplicate(ex)
            Return DuplicateFromException(ex, "ITEM_CODE_SERIES")
        End Try
    End Function

    ''' <summary>
    ''' Returns every store, ordered by name then ID, with its account display text. The branch is
    ''' included only where the schema has both TblStore.BranchID and TblBranch. The branch probe
    ''' runs on every call and is not cached. ISNULL turns missing names into empty strings and
    ''' missing IDs into zero.
    ''' </summary>
    Public Shared Function LoadStores(ByVal connectionString As String) As List(Of VelratoStoreLookup)
        Dim result As New List(Of VelratoStoreLookup)()
        Using connection As New SqlConnection(RequireConnectionString(connectionString))
            connection.Open()
            Dim hasBranch As Boolean = StoreBranchColumnExists(connection, Nothing)
            ' The account text joins TreeNum and TreeName with a hyphen, for example 1201 and Cash
            ' give 1201-Cash. If either part is NULL the joined value is NULL, and ISNULL turns it
            ' into an empty string.
            Using command As New SqlCommand("SELECT s.StoreID,ISNULL(s.StoreName,N'') AS StoreName," &
"ISNULL(s.StoreTreeID,0) AS StoreTreeID," &
"ISNULL((SELECT TOP(1) t.TreeNum+'-'+t.TreeName FROM dbo.TblTree t WHERE t.TreeID=s.StoreTreeID),N'') AS StoreTreeName " &
If(hasBranch, ",ISNULL(s.BranchID,0) AS BranchID," &
"ISNULL((SELECT TOP(1) b.BranchName FROM dbo.TblBranch b WHERE b.BranchID=s.BranchID),N'') AS BranchName ", "") &
"FROM dbo.TblStore s ORDER BY s.StoreName,s.StoreID", connection)
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        ' Columns 4 and 5 exist only when the branch probe succeeded, so they are
                        ' read only then. Otherwise BranchID stays Nothing and BranchName is
                        ' empty, and SaveStore takes a Nothing BranchID to mean leave the stored
                        ' branch unchanged.
                        result.Add(New VelratoStoreLookup() With {
                            .StoreID = reader.GetInt64(0),
                            .StoreName = reader.GetString(1),
                            .StoreTreeID = reader.GetInt64(2),
                            .StoreTreeName = reader.GetString(3),
                            .BranchID = If(hasBranch, CType(reader.GetInt64(4), Long?), Nothing),
                            .BranchName = If(hasBranch, reader.GetString(5), "")
                        })
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Returns True only when the column dbo.TblStore.BranchID and the user table dbo.TblBranch
    ''' both exist. COL_LENGTH and OBJECT_ID yield NULL for missing objects. Unlike the category
    ''' probes, this result is not cached.
    ''' </summary>
    Private Shared Function StoreBranchColumnExists(ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As Boolean
        Using command As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblStore',N'BranchID') IS NULL OR OBJECT_ID(N'dbo.TblBranch',N'U') IS NULL THEN 0 ELSE 1 END", connection, transaction)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Returns TreeNum and TreeName joined by a hyphen for one account. A non-positive ID, or an ID
    ''' with no row, gives an empty string, since Convert.ToString of Nothing is empty. Each part is
    ''' wrapped in ISNULL here, so a missing part leaves just the other side of the hyphen, such as
    ''' -Cash.
    ''' </summary>
    Public Shared Function LoadTreeDisplayName(ByVal connectionString As String, ByVal treeID As Long) As String
        If treeID <= 0 Then Return ""
        Using connection As New SqlConnection(RequireConnectionString(connectionString))
            connection.Open()
            Using command As New SqlCommand("SELECT TOP(1) ISNULL(t.TreeNum,N'')+'-'+" &
"ISNULL(t.TreeName,N'') FROM dbo.TblTree t WHERE t.TreeID=@ID", connection)
                command.Parameters.Add("@ID", SqlDbType.BigInt).Value = treeID
                Return Convert.ToString(command.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Inserts or updates a store in one serializable transaction under the store app lock. Inside
    ''' the transaction, existence, account, name uniqueness and branch are checked in that order,
    ''' and the first failure returns without writing.
    ''' </summary>
    Public Shared Function SaveStore(ByVal value As VelratoStoreLookup, ByVal connectionString As String,
        ByVal requireAccount As Boolean) As VelratoItemMasterSaveResult
        If value Is Nothing Then Return InvalidResult("STORE_REQUIRED")
        ' Store names are only trimmed, not passed through NormalizeName, before the same empty
        ' and length checks as categories and series.
        Dim name As String = (If(value.StoreName, "")).Trim()
        Dim nameValidation As VelratoItemMasterSaveResult = ValidateName(name, "STORE")
        If nameValidation IsNot Nothing Then Return nameValidation
        Dim treeID As Long = If(value.StoreTreeID > 0, value.StoreTreeID, 0L)
        ' Non-positive account IDs are stored as 0. This rule is checked before any connection is
        ' opened, and an account of 0 is accepted when requireAccount is False.
        If requireAccount AndAlso treeID <= 0 Then Return InvalidResult("STORE_ACCOUNT_REQUIRED", value.StoreID)
        Return ExecuteWrite(connectionString, Function(connection, transaction)
                                                  AcquireCodeLock(connection, transaction, StoreLockResource)
                                                  ' An existing store must still be present. No Del
                                                  ' filter is applied to TblStore in this class, and
                                                  ' DeleteStore removes rows outright.
                                                  If value.StoreID > 0 AndAlso
                                                          LoadRow(connection, transaction, "SELECT StoreName,StoreTreeID FROM dbo.TblStore WITH (UPDLOCK,HOLDLOCK) WHERE StoreID=@ID", value.StoreID) Is Nothing Then
                                                      Return NotFoundResult("STORE_NOT_FOUND", value.StoreID)
                                                  End If
                                                  ' An account of 0 skips this check. A positive one
                                                  ' only has to exist in TblTree; no active or deleted
                                                  ' flag is tested.
                                                  If treeID > 0 Then
                                                      Using account As New SqlCommand("SELECT TOP(1) 1 FROM dbo.TblTree WHERE TreeID=@ID", connection, transaction)
                                                          account.Parameters.Add("@ID", SqlDbType.BigInt).Value = treeID
                                                          Dim accountValue As Object = account.ExecuteScalar()
                                                          If accountValue Is Nothing OrElse accountValue Is DBNull.Value Then
                                                              Return InvalidResult("STORE_ACCOUNT_INVALID", value.StoreID)
                                                          End If
                                                      End Using
                                                  End If
                                                  ' Store names must be unique among all other stores,
                                                  ' compared with the column's database collation. For
                                                  ' a new store @ID is its non-positive StoreID, so
                                                  ' every store with a positive ID is compared.
                                                  Using duplicate As New SqlCommand("SELECT TOP(1) 1 FROM dbo.TblStore WITH (UPDLOCK,HOLDLOCK) WHERE StoreID<>@ID AND StoreName=@Name", connection, transaction)
                                                      duplicate.Parameters.Add("@ID", SqlDbType.BigInt).Value = value.StoreID
                                                      duplicate.Parameters.Add("@Name", SqlDbType.NVarChar, -1).Value = name
                                                      Dim duplicateValue As Object = duplicate.ExecuteScalar()
                                                      If duplicateValue IsNot Nothing AndAlso duplicateValue IsNot DBNull.Value Then
                                                          Return VelratoItemMasterSaveResult.Failure(
                                                              SilaItemMasterSaveStatus.DuplicateName, "STORE_NAME_DUPLICATE", value.StoreID)
                                                      End If
                                                  End Using
                                                  ' The branch is written only when the caller set
                                                  ' BranchID and the schema supports it. Nothing
                                                  ' leaves the stored branch untouched on update, and
                                                  ' zero or negative clears it to NULL. Example:
                                                  ' BranchID 0 writes NULL, while BranchID 3 writes 3
                                                  ' once TblBranch confirms a non-deleted row 3.
                                                  Dim hasBranch As Boolean = value.BranchID IsNot Nothing AndAlso
                                                      StoreBranchColumnExists(connection, transaction)
                                                  Dim branchValue As Object = If(Not hasBranch OrElse value.BranchID.Value <= 0,
                                                      DirectCast(DBNull.Value, Object), value.BranchID.Value)
                                                  If hasBranch AndAlso value.BranchID.Value > 0 Then
                                                      Using branchCommand As New SqlCommand("SELECT TOP(1) 1 FROM dbo.TblBranch WHERE BranchID=@Branch AND Del=0", connection, transaction)
                                                          branchCommand.Parameters.Add("@Branch", SqlDbType.BigInt).Value = value.BranchID.Value
                                                          Dim branchFound As Object = branchCommand.ExecuteScalar()
                                                          If branchFound Is Nothing OrElse branchFound Is DBNull.Value Then
                                                              Return InvalidResult("STORE_BRANCH_INVALID", value.StoreID)
                                                          End If
                                                      End Using
                                                  End If
                                                  ' Insert and update each pick one of two statements
                                                  ' by hasBranch. The BranchID column is named only
                                                  ' when @Branch is supplied.
                                                  If value.StoreID <= 0 Then
                                                      Using command As New SqlCommand(If(hasBranch,
                                                          "INSERT dbo.TblStore(StoreName,StoreTreeID,BranchID) OUTPUT INSERTED.StoreID VALUES(@Name,@TreeID,@Branch)",
                                                          "INSERT dbo.TblStore(StoreName,StoreTreeID) OUTPUT INSERTED.StoreID VALUES(@Name,@TreeID)"), connection, transaction)
                                                          command.Parameters.Add("@Name", SqlDbType.NVarChar, -1).Value = name
                                                          command.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
                                                          If hasBranch Then command.Parameters.Add("@Branch", SqlDbType.BigInt).Value = branchValue
                                                          Return VelratoItemMasterSaveResult.Saved(Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture))
                                                      End Using
                                                  End If
                                                  Using command As New SqlCommand(If(hasBranch,
                                                      "UPDATE dbo.TblStore SET StoreName=@Name,StoreTreeID=@TreeID,BranchID=@Branch WHERE StoreID=@ID",
                                                      "UPDATE dbo.TblStore SET StoreName=@Name,StoreTreeID=@TreeID WHERE StoreID=@ID"), connection, transaction)
                                                      command.Parameters.Add("@Name", SqlDbType.NVarChar, -1).Value = name
                                                      command.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
                                                      If hasBranch Then command.Parameters.Add("@Branch", SqlDbType.BigInt).Value = branchValue
                                                      command.Parameters.Add("@ID", SqlDbType.BigInt).Value = value.StoreID
                                                      If command.ExecuteNonQuery() <> 1 Then Return NotFoundResult("STORE_NOT_FOUND", value.StoreID)
                                                      Return VelratoItemMasterSaveResult.Saved(value.StoreID)
                                                  End Using
                                              End Function)
    End Function

    ''' <summary>
    ''' Removes a store row outright after four checks: the store exists, it is not the last store,
    ''' no discovered column refers to it, and TblStoreItem holds no nonzero StoreMelsavel for it.
    ''' All checks run under the store app lock and locked reads inside a serializable transaction.
    ''' The rows they read stay locked until the delete commits or rolls back.
    ''' </summary>
    Public Shared Function DeleteStore(ByVal storeID As Long, ByVal connectionString As String) As VelratoItemMasterSaveResult
        If storeID <= 0 Then Return InvalidResult("STORE_REQUIRED")
        Return ExecuteWrite(connectionString, Function(connection, transaction)
                                                  AcquireCodeLock(connection, transaction, StoreLockResource)
                                                  If LoadRow(connection, transaction, "SELECT StoreName FROM dbo.TblStore WITH (UPDLOCK,HOLDLOCK) WHERE StoreID=@ID", storeID) Is Nothing Then
                                                      Return NotFoundResult("STORE_NOT_FOUND", storeID)
                                                  End If
                                                  ' The whole table is counted with locks. With one
                                                  ' store or none left the delete is refused, so this
                                                  ' method never empties the table.
                                                  Using count As New SqlCommand("SELECT COUNT_BIG(*) FROM dbo.TblStore WITH (UPDLOCK,HOLDLOCK)", connection, transaction)
                                                      If Convert.ToInt64(count.ExecuteScalar(), CultureInfo.InvariantCulture) <= 1 Then
                                                          Return InvalidResult("STORE_LAST", storeID)
                                                      End If
                                                  End Using
                                                  Dim usageSql As New List(Of String)()
                                                  ' Finds, from the catalog, every user-table column
                                                  ' that has one of the listed store column names or
                                                  ' is a foreign key to dbo.TblStore. Only columns
                                                  ' whose system_type_id is in the listed set are
                                                  ' included. TblStore is excluded, and TblStoreItem
                                                  ' is left to the balance check below. QUOTENAME
                                                  ' brackets each name before it is concatenated into
                                                  ' SQL.
                                                  Using schema As New SqlCommand("SELECT DISTINCT QUOTENAME(s.name)+N'.'+QUOTENAME(t.name)," &
"QUOTENAME(c.name) FROM sys.tables t JOIN sys.schemas s ON s.schema_id=t.schema_id " &
"JOIN sys.columns c ON c.object_id=t.object_id WHERE t.is_ms_shipped=0 AND t.object_id<>ISNULL(OBJECT_ID(N'dbo.TblStore'),0) AND t.object_id<>ISNULL(OBJECT_ID(N'dbo.TblStoreItem'),0) AND " &
"(c.name IN(N'StoreID',N'FromStoreID',N'ToStoreID',N'FatoraStoreID',N'FatoraEntajStoreID') OR " &
"EXISTS(SELECT 1 FROM sys.foreign_key_columns f WHERE f.parent_object_id=t.object_id AND " &
"f.parent_column_id=c.column_id AND f.referenced_object_id=OBJECT_ID(N'dbo.TblStore'))) AND " &
"c.system_type_id IN(48,52,56,127,106,108)", connection, transaction)
                                                      Using reader As SqlDataReader = schema.ExecuteReader()
                                                          While reader.Read()
                                                              usageSql.Add("SELECT TOP(1) 1 FROM " & reader.GetString(0) &
                                                                  " WITH (UPDLOCK,HOLDLOCK) WHERE " & reader.GetString(1) & "=@ID")
                                                          End While
                                                      End Using
                                                  End Using
                                                  ' Each discovered column is probed separately. The
                                                  ' first row found stops the loop with STORE_IN_USE,
                                                  ' and ExecuteWrite then rolls back.
                                                  For Each sql As String In usageSql
                                                      Using usage As New SqlCommand(sql, connection, transaction)
                                                          usage.Parameters.Add("@ID", SqlDbType.BigInt).Value = storeID
                                                          If usage.ExecuteScalar() IsNot Nothing Then Return InvalidResult("STORE_IN_USE", storeID)
                                                      End Using
                                                  Next
                                                  ' When TblStoreItem does not exist the batch returns
                                                  ' no result set, ExecuteScalar returns Nothing, and
                                                  ' the delete goes ahead. Rows with a zero or NULL
                                                  ' StoreMelsavel do not block it.
                                                  Using balance As New SqlCommand("IF OBJECT_ID(N'dbo.TblStoreItem',N'U') IS NOT NULL " &
                                                      "SELECT TOP(1) 1 FROM dbo.TblStoreItem WITH (UPDLOCK,HOLDLOCK) WHERE StoreID=@ID " &
                                                      "AND ISNULL(StoreMelsavel,0)<>0", connection, transaction)
                                                      balance.Parameters.Add("@ID", SqlDbType.BigInt).Value = storeID
                                                      If balance.ExecuteScalar() IsNot Nothing Then Return InvalidResult("STORE_HAS_BALANCE", storeID)
                                                  End Using
                                                  ' No Del column is involved, so the row is
                                                  ' physically removed. That is why every referencing
                                                  ' column had to be checked first.
                                                  Using command As New SqlCommand("DELETE dbo.TblStore WHERE StoreID=@ID", connection, transaction)
                                                      command.Parameters.Add("@ID", SqlDbType.BigInt).Value = storeID
                                                      If command.ExecuteNonQuery() <> 1 Then Return NotFoundResult("STORE_NOT_FOUND", storeID)
                                                  End Using
                                                  Return VelratoItemMasterSaveResult.Saved(storeID)
                                              End Function)
    End Function

    ''' <summary>
    ''' Marks a category inactive. The active-descendant check runs before the already-inactive
    ''' shortcut, so even an inactive category gets ITEM_CATEGORY_ACTIVE_DESCENDANT if anything
    ''' below it is active. Otherwise, calling this again on an inactive category succeeds without
    ''' writing anything. System categories are refused.
    ''' </summary>
    Public Shared Function StopCategory(ByVal categoryID As Long, ByVal connectionString As String,
        Optional ByVal saveUser As Long = 0) As VelratoItemMasterSaveResult
        If categoryID <= 0 Then Return InvalidResult("ITEM_CATEGORY_REQUIRED")
        Return ExecuteWrite(connectionString, Function(connection, transaction)
                                                  AcquireCodeLock(connection, transaction, CategoryCodeLockResource)
                                                  Dim existing As DataRow = LoadRow(connection, transaction,
                                                      "SELECT IsActive,IsSystem FROM dbo.TblItemCategory WITH (UPDLOCK,HOLDLOCK) WHERE CategoryID=@ID AND Del=0", categoryID)
                                                  If existing Is Nothing Then Return NotFoundResult("ITEM_CATEGORY_NOT_FOUND", categoryID)
                                                  If Convert.ToBoolean(existing("IsSystem")) Then Return ProtectedResult("ITEM_CATEGORY_PROTECTED", categoryID)
                                                  ' See HasActiveCategoryDescendant: the whole live
                                                  ' subtree counts, not only direct children.
                                                  If HasActiveCategoryDescendant(connection, transaction, categoryID) Then
                                                      Return InvalidResult("ITEM_CATEGORY_ACTIVE_DESCENDANT", categoryID)
                                                  End If
                                                  If Not Convert.ToBoolean(existing("IsActive")) Then Return VelratoItemMasterSaveResult.Saved(categoryID)
                                                  Using command As New SqlCommand("UPDATE dbo.TblItemCategory SET IsActive=0,EditUser=@SaveUser,
EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME())
WHERE CategoryID=@ID AND Del=0", connection, transaction)
                                                      command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = saveUser
                                                      command.Parameters.Add("@ID", SqlDbType.BigInt).Value = categoryID
                                                      If command.ExecuteNonQuery() <> 1 Then Return NotFoundResult("ITEM_CATEGORY_NOT_FOUND", categoryID)
                                                  End Using
                                                  Return VelratoItemMasterSaveResult.Saved(categoryID)
                                              End Function)
    End Function

    ''' <summary>
    ''' Marks a series inactive, and an already inactive series returns success without changes. If
    ''' the series is the default, the flag first moves to the other active, non-deleted series with
    ''' the lowest SeriesCode, then SeriesID. With no such series the stop is refused, so this
    ''' method does not stop a default that has no successor. System series are refused.
    ''' </summary>
    Public Shared Function StopCodeSeries(ByVal seriesID As Long, ByVal connectionString As String,
        Optional ByVal saveUser As Long = 0) As VelratoItemMasterSaveResult
        If seriesID <= 0 Then Return InvalidResult("ITEM_CODE_SERIES_REQUIRED")
        Return ExecuteWrite(connectionString, Function(connection, transaction)
                                                  AcquireCodeLock(connection, transaction, SeriesCodeLockResource)
                                                  Dim existing As DataRow = LoadRow(connection, transaction,
                                                      "SELECT IsDefault,IsActive,IsSystem FROM dbo.TblItemCodeSeries WITH (UPDLOCK,HOLDLOCK) WHERE SeriesID=@ID AND Del=0", seriesID)
                                                  If existing Is Nothing Then Return NotFoundResult("ITEM_CODE_SERIES_NOT_FOUND", seriesID)
                                                  If Convert.ToBoolean(existing("IsSystem")) Then Return ProtectedResult("ITEM_CODE_SERIES_PROTECTED", seriesID)
                                                  If Not Convert.ToBoolean(existing("IsActive")) Then Return VelratoItemMasterSaveResult.Saved(seriesID)
                                                  If Convert.ToBoolean(existing("IsDefault")) Then
                                                      Dim replacementID As Long
                                                      ' Codes are ordered as text. Example: stopping
                                                      ' default SRS-000002 while SRS-000001 and SRS-000005
                                                      ' are active moves the default to SRS-000001.
                                                      Using replacement As New SqlCommand("SELECT TOP(1) SeriesID FROM dbo.TblItemCodeSeries " &
"WITH (UPDLOCK,HOLDLOCK) WHERE SeriesID<>@ID AND IsActive=1 AND Del=0 ORDER BY SeriesCode,SeriesID", connection, transaction)
                                                          replacement.Parameters.Add("@ID", SqlDbType.BigInt).Value = seriesID
                                                          Dim replacementValue As Object = replacement.ExecuteScalar()
                                                          If replacementValue Is Nothing OrElse replacementValue Is DBNull.Value Then
                                                              Return InvalidResult("ITEM_CODE_SERIES_ONLY_ACTIVE", seriesID)
                                                          End If
                                                          replacementID = Convert.ToInt64(replacementValue, CultureInfo.InvariantCulture)
                                                      End Using
                                                      ' A single UPDATE sets the flag on the replacement
                                                      ' and clears it on the stopped series. No other
                                                      ' series rows are touched.
                                                      Using reassign As New SqlCommand("UPDATE dbo.TblItemCodeSeries SET " &
"IsDefault=CASE WHEN SeriesID=@ReplacementID THEN 1 ELSE 0 END,EditUser=@SaveUser," &
"EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME()) " &
"WHERE SeriesID IN(@ID,@ReplacementID)", connection, transaction)
                                                          reassign.Parameters.Add("@ReplacementID", SqlDbType.BigInt).Value = replacementID
                                                          reassign.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = saveUser
                                                          reassign.Parameters.Add("@ID", SqlDbType.BigInt).Value = seriesID
                                                          reassign.ExecuteNonQuery()
                                                      End Using
                                                  End If
                                                  Using command As New SqlCommand("UPDATE dbo.TblItemCodeSeries SET IsActive=0,EditUser=@SaveUser,
EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME())
WHERE SeriesID=@ID AND Del=0", connection, transaction)
                                                      command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = saveUser
                                                      command.Parameters.Add("@ID", SqlDbType.BigInt).Value = seriesID
                                                      If command.ExecuteNonQuery() <> 1 Then Return NotFoundResult("ITEM_CODE_SERIES_NOT_FOUND", seriesID)
                                                  End Using
                                                  Return VelratoItemMasterSaveResult.Saved(seriesID)
                                              End Function)
    End Function

    ''' <summary>
    ''' Soft-deletes a category by setting Del=1 after proving nothing refers to it, and refuses
    ''' system categories. The search covers every user-table column named ItemCategoryID,
    ''' CategoryID or ParentCategoryID, apart from the category table's own key, plus any foreign
    ''' key to dbo.TblItemCategory. A category with a non-deleted child, active or not, therefore
    ''' stays in place.
    ''' </summary>
    Public Shared Function DeleteCategory(ByVal categoryID As Long, ByVal connectionString As String,
        Optional ByVal saveUser As Long = 0) As VelratoItemMasterSaveResult
        If categoryID <= 0 Then Return InvalidResult("ITEM_CATEGORY_REQUIRED")
        Return ExecuteWrite(connectionString, Function(connection, transaction)
                                                  AcquireCodeLock(connection, transaction, CategoryCodeLockResource)
                                                  Dim existing As DataRow = LoadRow(connection, transaction,
                                                      "SELECT IsSystem FROM dbo.TblItemCategory WITH (UPDLOCK,HOLDLOCK) WHERE CategoryID=@ID AND Del=0", categoryID)
                                                  If existing Is Nothing Then Return NotFoundResult("ITEM_CATEGORY_NOT_FOUND", categoryID)
                                                  If Convert.ToBoolean(existing("IsSystem")) Then Return ProtectedResult("ITEM_CATEGORY_PROTECTED", categoryID)
                                                  Dim usageSql As New List(Of String)()
                                                  Using schema As New SqlCommand("SELECT DISTINCT QUOTENAME(s.name)+N'.'+QUOTENAME(t.name)," &
"QUOTENAME(c.name) FROM sys.tables t JOIN sys.schemas s ON s.schema_id=t.schema_id " &
"JOIN sys.columns c ON c.object_id=t.object_id WHERE t.is_ms_shipped=0 AND " &
"((c.name IN(N'ItemCategoryID',N'CategoryID',N'ParentCategoryID') AND " &
"NOT(t.object_id=OBJECT_ID(N'dbo.TblItemCategory') AND c.name=N'CategoryID')) OR " &
"EXISTS(SELECT 1 FROM sys.foreign_key_columns f WHERE f.parent_object_id=t.object_id AND " &
"f.parent_column_id=c.column_id AND f.referenced_object_id=OBJECT_ID(N'dbo.TblItemCategory'))) AND " &
"c.system_type_id IN(48,52,56,127,106,108)", connection, transaction)
                                                      Using reader As SqlDataReader = schema.ExecuteReader()
                                                          While reader.Read()
                                                              ' Child rows in the category table count only when
                                                              ' not deleted. The comparison matches QUOTENAME's
                                                              ' output form, so the literal must stay exactly
                                                              ' [dbo].[TblItemCategory]. Rows in other tables
                                                              ' block the delete whatever their own state.
                                                              usageSql.Add("SELECT TOP(1) 1 FROM " & reader.GetString(0) &
                                                                  " WITH (UPDLOCK,HOLDLOCK) WHERE " & reader.GetString(1) & "=@ID" &
                                                                  If(reader.GetString(0) = "[dbo].[TblItemCategory]", " AND Del=0", ""))
                                                          End While
                                                      End Using
                                                  End Using
                                                  For Each sql As String In usageSql
                                                      Using usage As New SqlCommand(sql, connection, transaction)
                                                          usage.Parameters.Add("@ID", SqlDbType.BigInt).Value = categoryID
                                                          If usage.ExecuteScalar() IsNot Nothing Then Return InvalidResult("ITEM_CATEGORY_IN_USE", categoryID)
                                                      End Using
                                                  Next
                                                  ' Del=1 keeps the row, so its code and name stay
                                                  ' taken for the duplicate checks, which do not
                                                  ' filter on Del.
                                                  Using command As New SqlCommand("UPDATE dbo.TblItemCategory SET Del=1,EditUser=@User,
EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME())
WHERE CategoryID=@ID AND Del=0", connection, transaction)
                                                      command.Parameters.Add("@ID", SqlDbType.BigInt).Value = categoryID
                                                      command.Parameters.Add("@User", SqlDbType.BigInt).Value = saveUser
                                                      If command.ExecuteNonQuery() <> 1 Then Return NotFoundResult("ITEM_CATEGORY_NOT_FOUND", categoryID)
                                                  End Using
                                                  Return VelratoItemMasterSaveResult.Saved(categoryID)
                                              End Function)
    End Function

    ''' <summary>
    ''' Suggests the hierarchy code a new child of the given parent would get. The parent's code
    ''' comes from LoadCategories with inactive rows included, and an unknown or deleted parent
    ''' throws. The number is the count of all rows under that parent plus one, deleted rows
    ''' included, matching how LoadCategories numbers siblings before filtering Del. Example: parent
    ''' 2.3 with four child rows gives 2.3.5, and with no parent, three roots give 4.
    ''' </summary>
    Public Shared Function ProposeCategoryHierarchyCode(ByVal connectionString As String,
        ByVal parentCategoryID As Long?) As String
        Dim parentPrefix As String = ""
        If parentCategoryID IsNot Nothing Then
            For Each category As VelratoItemCategoryLookup In LoadCategories(connectionString, True)
                If category.CategoryID = parentCategoryID.Value Then
                    parentPrefix = category.HierarchyCode & "."
                    Exit For
                End If
            Next
            If parentPrefix = "" Then Throw New InvalidOperationException("ITEM_CATEGORY_PARENT_INVALID")
        End If
        ' A second connection is opened after LoadCategories has closed its own. No lock is taken,
        ' so another insert can overtake the suggestion.
        Using connection As New SqlConnection(RequireConnectionString(connectionString))
            connection.Open()
            Using command As New SqlCommand("SELECT COUNT_BIG(*)+1 FROM dbo.TblItemCategory " &
"WHERE ParentCategoryID=@ParentID OR (ParentCategoryID IS NULL AND @ParentID IS NULL)", connection)
                AddNullableLong(command, "@ParentID", parentCategoryID)
                Return parentPrefix & Convert.ToInt64(command.ExecuteScalar()).ToString(
                    CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Shows the next category code without a transaction or lock hints. SaveCategory allocates
    ''' again under the lock, so the saved code can differ if another category is created meanwhile.
    ''' </summary>
    Public Shared Function ProposeCategoryCode(ByVal connectionString As String) As String
        Using connection As New SqlConnection(RequireConnectionString(connectionString))
            connection.Open()
            Return ReadNextCategoryCode(connection, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Shows the next SRS- code without locks. SaveCodeSeries allocates its own code under the
    ''' series lock, so the suggestion is advisory.
    ''' </summary>
    Public Shared Function ProposeCodeSeriesCode(ByVal connectionString As String) As String
        Using connection As New SqlConnection(RequireConnectionString(connectionString))
            connection.Open()
            Return ReadNextSeriesCode(connection, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Runs one write on a new connection inside a Serializable transaction. It commits only when
    ''' the action returns a successful result; a Nothing or failure result rolls back. An exception
    ''' leaves the Using blocks, and disposing the uncommitted transaction rolls it back before the
    ''' exception reaches the caller.
    ''' </summary>
    Private Shared Function ExecuteWrite(ByVal connectionString As String,
        ByVal action As Func(Of SqlConnection, SqlTransaction, VelratoItemMasterSaveResult)) _
        As VelratoItemMasterSaveResult
        Using connection As New SqlConnection(RequireConnectionString(connectionString))
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim result As VelratoItemMasterSaveResult = action(connection, transaction)
                If result IsNot Nothing AndAlso result.IsSuccess Then
                    transaction.Commit()
                Else
                    transaction.Rollback()
                End If
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Generic stop for a table with IsActive, IsSystem and Del columns. The table and ID column
    ''' names are concatenated into SQL, so they must be fixed identifiers. It follows the same
    ''' steps as StopCategory but takes no app lock and does no descendant check.
    ''' </summary>
    Private Shared Function StopSimpleMaster(ByVal tableName As String, ByVal idColumn As String,
        ByVal entityID As Long, ByVal entityCode As String, ByVal connectionString As String,
        ByVal saveUser As Long) As VelratoItemMasterSaveResult
        If entityID <= 0 Then Return InvalidResult(entityCode & "_REQUIRED")
        Return ExecuteWrite(connectionString, Function(connection, transaction)
                                                  Dim existing As DataRow = LoadRow(connection, transaction,
                                                      "SELECT IsActive,IsSystem FROM dbo." & tableName & " WITH (UPDLOCK,HOLDLOCK) WHERE " & idColumn & "=@ID AND Del=0", entityID)
                                                  If existing Is Nothing Then Return NotFoundResult(entityCode & "_NOT_FOUND", entityID)
                                                  If Convert.ToBoolean(existing("IsSystem")) Then Return ProtectedResult(entityCode & "_PROTECTED", entityID)
                                                  If Not Convert.ToBoolean(existing("IsActive")) Then Return VelratoItemMasterSaveResult.Saved(entityID)
                                                  Using command As New SqlCommand("UPDATE dbo." & tableName & " SET IsActive=0,EditUser=@SaveUser,
EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME())
WHERE " & idColumn & "=@ID AND Del=0", connection, transaction)
                                                      command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = saveUser
                                                      command.Parameters.Add("@ID", SqlDbType.BigInt).Value = entityID
                                                      If command.ExecuteNonQuery() <> 1 Then Return NotFoundResult(entityCode & "_NOT_FOUND", entityID)
                                                  End Using
                                                  Return VelratoItemMasterSaveResult.Saved(entityID)
                                              End Function)
    End Function

    ''' <summary>
    ''' Takes an exclusive application lock named by lockResource and owned by the transaction. A
    ''' transaction is therefore required, and the lock is released at commit or rollback. It waits
    ''' up to 15000 ms.
    ''' </summary>
    Private Shared Sub AcquireCodeLock(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal lockResource As String)
        Using command As New SqlCommand("DECLARE @Result int; EXEC @Result=sys.sp_getapplock
@Resource=@Resource,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; SELECT @Result;",
                connection, transaction)
            command.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = lockResource
            ' sp_getapplock returns a negative value when the lock is not granted. That becomes an
            ' InvalidOperationException, which ExecuteWrite lets through after rolling back.
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) < 0 Then
                Throw New InvalidOperationException("ITEM_MASTER_CODE_LOCK_FAILED")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' This wrapper is used inside write transactions. Passing a transaction adds UPDLOCK,HOLDLOCK
    ''' to the read in ReadNextCategoryCode.
    ''' </summary>
    Private Shared Function AllocateNextCategoryCode(ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As String
        Return ReadNextCategoryCode(connection, transaction)
    End Function

    ''' <summary>
    ''' Returns one more than the largest category code that parses as a positive bigint; TRY_CAST
    ''' ignores codes with any other content. Example: codes 7, 0012 and A15 give 12, so 13 is
    ''' returned, and an empty table gives 1. Locks are taken only when a transaction is passed.
    ''' </summary>
    Private Shared Function ReadNextCategoryCode(ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As String
        Dim maximumCode As Long
        Using command As New SqlCommand("SELECT ISNULL(MAX(TRY_CAST(CategoryCode AS bigint)),0) " &
"FROM dbo.TblItemCategory" & If(transaction Is Nothing, "", " WITH (UPDLOCK,HOLDLOCK)") & " WHERE TRY_CAST(CategoryCode AS bigint)>0",
                connection, transaction)
            maximumCode = Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
        ' Long.MaxValue cannot be incremented without overflow, so the code space is reported as
        ' exhausted instead.
        If maximumCode = Long.MaxValue Then Throw New InvalidOperationException(
            "ITEM_MASTER_CODE_SPACE_EXHAUSTED")
        Return (maximumCode + 1).ToString(CultureInfo.InvariantCulture)
    End Function

    Private Shared Function AllocateNextSeriesCode(ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As String
        Return ReadNextSeriesCode(connection, transaction)
    End Function

    ''' <summary>
    ''' Series codes have the form SRS- plus six characters, and the LIKE pattern with length 10
    ''' selects those rows. SUBSTRING from position 5 takes the six characters, and TRY_CAST drops
    ''' any that are not a number. Example: SRS-000041 and SRS-00AB12 give 41, so SRS-000042 is
    ''' returned. D6 pads to six digits, so 999999 is the last usable number.
    ''' </summary>
    Private Shared Function ReadNextSeriesCode(ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As String
        Dim maximumNumber As Long
        Using command As New SqlCommand("SELECT ISNULL(MAX(TRY_CAST(SUBSTRING(SeriesCode,5,6) AS bigint)),0) " &
"FROM dbo.TblItemCodeSeries" & If(transaction Is Nothing, "", " WITH (UPDLOCK,HOLDLOCK)") & " WHERE SeriesCode LIKE N'SRS-______' AND LEN(SeriesCode)=10",
                connection, transaction)
            maximumNumber = Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
        If maximumNumber >= 999999 Then Throw New InvalidOperationException(
            "ITEM_MASTER_CODE_SPACE_EXHAUSTED")
        Return "SRS-" & (maximumNumber + 1).ToString("D6", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Walks the whole subtree below the category through non-deleted rows and reports whether any
    ''' of them is active. Descent stops at deleted rows, so active rows below a deleted child are
    ''' not seen. Rows are read with update locks held until the transaction ends.
    ''' </summary>
    Private Shared Function HasActiveCategoryDescendant(ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction, ByVal categoryID As Long) As Boolean
        Using command As New SqlCommand(";WITH Descendants AS(
SELECT CategoryID,IsActive FROM dbo.TblItemCategory WITH (UPDLOCK,HOLDLOCK)
WHERE ParentCategoryID=@CategoryID AND Del=0
UNION ALL
SELECT c.CategoryID,c.IsActive FROM dbo.TblItemCategory c WITH (UPDLOCK,HOLDLOCK)
INNER JOIN Descendants d ON c.ParentCategoryID=d.CategoryID WHERE c.Del=0)
SELECT TOP(1) 1 FROM Descendants WHERE IsActive=1 OPTION(MAXRECURSION 32767);", connection, transaction)
            command.Parameters.Add("@CategoryID", SqlDbType.BigInt).Value = categoryID
            Dim value As Object = command.ExecuteScalar()
            Return value IsNot Nothing AndAlso value IsNot DBNull.Value
        End Using
    End Function

    ''' <summary>
    ''' Looks for another category with the same code anywhere, or the same name under the same
    ''' parent, where two roots count as the same parent. The ORDER BY returns a code clash ahead of
    ''' a name clash. With no Del filter, soft-deleted rows still reserve their codes and names.
    ''' Equality follows the columns' database collation, not SameText.
    ''' </summary>
    Private Shared Function FindCategoryDuplicate(ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction, ByVal categoryID As Long, ByVal code As String,
        ByVal name As String, ByVal parentID As Long?) As VelratoItemMasterSaveResult
        Using command As New SqlCommand("SELECT TOP(1) CASE WHEN CategoryCode=@Code THEN 1 ELSE 2 END
FROM dbo.TblItemCategory WITH (UPDLOCK,HOLDLOCK)
WHERE CategoryID<>@ID AND (CategoryCode=@Code OR (CategoryName=@Name AND
((ParentCategoryID=@ParentID) OR (ParentCategoryID IS NULL AND @ParentID IS NULL))))
ORDER BY CASE WHEN CategoryCode=@Code THEN 1 ELSE 2 END", connection, transaction)
            command.Parameters.Add("@ID", SqlDbType.BigInt).Value = categoryID
            command.Parameters.Add("@Code", SqlDbType.NVarChar, MaximumMasterCodeLength).Value = code
            command.Parameters.Add("@Name", SqlDbType.NVarChar, MaximumMasterNameLength).Value = name
            AddNullableLong(command, "@ParentID", parentID)
            Dim value As Object = command.ExecuteScalar()
            If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
            Return If(Convert.ToInt32(value, CultureInfo.InvariantCulture) = 1,
                VelratoItemMasterSaveResult.Failure(SilaItemMasterSaveStatus.DuplicateCode,
                "ITEM_CATEGORY_CODE_DUPLICATE", categoryID),
                VelratoItemMasterSaveResult.Failure(SilaItemMasterSaveStatus.DuplicateName,
                "ITEM_CATEGORY_NAME_DUPLICATE", categoryID))
        End Using
    End Function

    ''' <summary>
    ''' Performs the same check as FindCategoryDuplicate for a flat table: code and name must each
    ''' be unique across all other rows of tableName, deleted rows included. Table and column names
    ''' are concatenated into the SQL and must be fixed identifiers; only the values are parameters.
    ''' </summary>
    Private Shared Function FindSimpleDuplicate(ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction, ByVal tableName As String, ByVal idColumn As String,
        ByVal entityID As Long, ByVal codeColumn As String, ByVal code As String,
        ByVal nameColumn As String, ByVal name As String, ByVal entityCode As String) _
        As VelratoItemMasterSaveResult
        Using command As New SqlCommand("SELECT TOP(1) CASE WHEN " & codeColumn & "=@Code THEN 1 ELSE 2 END " &
"FROM dbo." & tableName & " WITH (UPDLOCK,HOLDLOCK) WHERE " & idColumn & "<>@ID AND (" &
codeColumn & "=@Code OR " & nameColumn & "=@Name) ORDER BY CASE WHEN " & codeColumn & "=@Code THEN 1 ELSE 2 END",
                connection, transaction)
            command.Parameters.Add("@ID", SqlDbType.BigInt).Value = entityID
            command.Parameters.Add("@Code", SqlDbType.NVarChar, MaximumMasterCodeLength).Value = code
            command.Parameters.Add("@Name", SqlDbType.NVarChar, MaximumMasterNameLength).Value = name
            Dim value As Object = command.ExecuteScalar()
            If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
            Dim isCodeDuplicate As Boolean = Convert.ToInt32(
                value, CultureInfo.InvariantCulture) = 1
            Return If(isCodeDuplicate,
                VelratoItemMasterSaveResult.Failure(
                    SilaItemMasterSaveStatus.DuplicateCode, entityCode & "_CODE_DUPLICATE",
                    entityID),
                VelratoItemMasterSaveResult.Failure(
                    SilaItemMasterSaveStatus.DuplicateName, entityCode & "_NAME_DUPLICATE",
                    entityID))
        End Using
    End Function

    ''' <summary>
    ''' Returns True when the proposed parent is the category itself or any non-deleted descendant
    ''' of it. Example: with 1 above 4 above 9, making 9 the parent of 1 finds 9 among the
    ''' descendants of 1 and returns True. Making 1 the parent of 9 returns False.
    ''' </summary>
    Private Shared Function CategoryWouldCycle(ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction, ByVal categoryID As Long, ByVal proposedParentID As Long) As Boolean
        If categoryID = proposedParentID Then Return True
        Using command As New SqlCommand(";WITH Descendants AS(
SELECT CategoryID FROM dbo.TblItemCategory WHERE ParentCategoryID=@CategoryID AND Del=0
UNION ALL
SELECT c.CategoryID FROM dbo.TblItemCategory c
INNER JOIN Descendants d ON c.ParentCategoryID=d.CategoryID WHERE c.Del=0)
SELECT TOP(1) 1 FROM Descendants WHERE CategoryID=@ParentID OPTION(MAXRECURSION 32767);", connection, transaction)
            command.Parameters.Add("@CategoryID", SqlDbType.BigInt).Value = categoryID
            command.Parameters.Add("@ParentID", SqlDbType.BigInt).Value = proposedParentID
            Dim value As Object = command.ExecuteScalar()
            Return value IsNot Nothing AndAlso value IsNot DBNull.Value
        End Using
    End Function

    ''' <summary>
    ''' Returns True only for a row with the given ID that is active and not deleted. The lock hints
    ''' hold the row until the transaction ends, so other transactions cannot change it before the
    ''' write that depends on it.
    ''' </summary>
    Private Shared Function IsActiveRow(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal tableName As String, ByVal idColumn As String, ByVal entityID As Long) As Boolean
        Using command As New SqlCommand("SELECT TOP(1) 1 FROM dbo." & tableName &
            " WITH (UPDLOCK,HOLDLOCK) WHERE " & idColumn & "=@ID AND IsActive=1 AND Del=0", connection, transaction)
            command.Parameters.Add("@ID", SqlDbType.BigInt).Value = entityID
            Dim value As Object = command.ExecuteScalar()
            Return value IsNot Nothing AndAlso value IsNot DBNull.Value
        End Using
    End Function

    Private Shared Function LoadRow(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal sql As String, ByVal entityID As Long) As DataRow
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@ID", SqlDbType.BigInt).Value = entityID
            Using adapter As New SqlDataAdapter(command)
                Dim table As New DataTable()
                adapter.Fill(table)
                If table.Rows.Count = 0 Then Return Nothing
                Return table.Rows(0)
            End Using
        End Using
    End Function

    Private Shared Sub AddCodeName(ByVal command As SqlCommand, ByVal code As String, ByVal name As String)
        command.Parameters.Add("@Code", SqlDbType.NVarChar, MaximumMasterCodeLength).Value = code
        command.Parameters.Add("@Name", SqlDbType.NVarChar, MaximumMasterNameLength).Value = name
    End Sub

    Private Shared Sub AddSeriesParameters(ByVal command As SqlCommand, ByVal code As String,
        ByVal name As String, ByVal prefix As String, ByVal suffix As String,
        ByVal value As VelratoItemCodeSeriesLookup, ByVal saveUser As Long,
        Optional ByVal includeCode As Boolean = True)
        If includeCode Then
            AddCodeName(command, code, name)
        Else
            command.Parameters.Add("@Name", SqlDbType.NVarChar, MaximumMasterNameLength).Value = name
        End If
        command.Parameters.Add("@Prefix", SqlDbType.NVarChar, MaximumSeriesAffixLength).Value = prefix
        command.Parameters.Add("@Suffix", SqlDbType.NVarChar, MaximumSeriesAffixLength).Value = suffix
        command.Parameters.Add("@DigitCount", SqlDbType.Int).Value = value.DigitCount
        command.Parameters.Add("@NextNumber", SqlDbType.BigInt).Value = value.NextNumber
        command.Parameters.Add("@IsDefault", SqlDbType.Bit).Value = value.IsDefault
        command.Parameters.Add("@AllowManual", SqlDbType.Bit).Value = value.AllowManual
        command.Parameters.Add("@IsActive", SqlDbType.Bit).Value = value.IsActive
        command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = saveUser
    End Sub

    ''' <summary>
    ''' A Nothing value is sent as DBNull, so the SQL compares it with IS NULL rather than with
    ''' equality.
    ''' </summary>
    Private Shared Sub AddNullableLong(ByVal command As SqlCommand,
        ByVal parameterName As String, ByVal value As Long?)
        command.Parameters.Add(parameterName, SqlDbType.BigInt).Value =
            If(value.HasValue, CType(value.Value, Object), DBNull.Value)
    End Sub

    ''' <summary>
    ''' The server and database names are part of the key. This keeps separate cache entries for
    ''' each database reached through this class.
    ''' </summary>
    Private Shared Function ProbeKey(ByVal connection As SqlConnection,
        ByVal probe As String) As String
        Return Convert.ToString(connection.DataSource, CultureInfo.InvariantCulture) & "|" &
            Convert.ToString(connection.Database, CultureInfo.InvariantCulture) &
            "|" & probe
    End Function

    ''' <summary>
    ''' Returns True at once when the key is cached. Otherwise it runs the probe SQL, which must
    ''' return 1 for present, and caches only a positive answer. The query runs outside the
    ''' SyncLock, so two callers may probe at the same time, and HashSet.Add ignores the second
    ''' addition.
    ''' </summary>
    Private Shared Function PositiveProbe(ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction, ByVal probe As String, ByVal sql As String) As Boolean
        Dim key As String = ProbeKey(connection, probe)
        SyncLock PresentColumnProbes
            If PresentColumnProbes.Contains(key) Then Return True
        End SyncLock
        Using command As New SqlCommand(sql, connection, transaction)
            Dim present As Boolean = Convert.ToInt32(
                command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
            If present Then
                SyncLock PresentColumnProbes
                    PresentColumnProbes.Add(key)
                End SyncLock
            End If
            Return present
        End Using
    End Function

    ''' <summary>
    ''' Returns True only when both printer columns exist. A table with just one of them is treated
    ''' as having neither.
    ''' </summary>
    Private Shared Function HasCategoryPrinterColumns(ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As Boolean
        Return PositiveProbe(
            connection, transaction, "CategoryPrinterColumns",
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblItemCategory',N'CategoryTalabyaPrinter') IS NOT NULL " &
            "AND COL_LENGTH(N'dbo.TblItemCategory',N'CategoryBarPrinter') IS NOT NULL THEN 1 ELSE 0 END")
    End Function

    ''' <summary>
    ''' This is Friend, so other code in the assembly shares the same cached probe result.
    ''' </summary>
    Friend Shared Function HasCategorySeriesColumn(ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As Boolean
        Return PositiveProbe(
            connection, transaction, "CategorySeriesColumn",
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblItemCategory',N'ItemCodeSeriesID') IS NOT NULL THEN 1 ELSE 0 END")
    End Function

    ''' <summary>
    ''' Finds the series that applies to a category: its own if usable, otherwise the nearest
    ''' ancestor's. The chain walks upward from depth 0 through non-deleted parents and stops after
    ''' depth 100. The join keeps only active, non-deleted series, and ORDER BY Depth picks the
    ''' closest. Example: category 12 without a series, parent 5 with stopped series 3, grandparent
    ''' 1 with active series 7 returns 7. Missing columns or matches return 0.
    ''' </summary>
    Public Shared Function ResolveCategorySeriesID(ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction, ByVal categoryID As Long) As Long
        If categoryID <= 0 OrElse Not HasCategorySeriesColumn(
                connection, transaction) Then
            Return 0
        End If
        Using command As New SqlCommand(";WITH Chain AS(SELECT CategoryID,
ParentCategoryID,ItemCodeSeriesID,0 AS Depth FROM dbo.TblItemCategory
WHERE CategoryID=@ID AND Del=0
UNION ALL SELECT p.CategoryID,p.ParentCategoryID,
p.ItemCodeSeriesID,c.Depth+1 FROM dbo.TblItemCategory p
INNER JOIN Chain c ON p.CategoryID=c.ParentCategoryID
WHERE p.Del=0 AND c.Depth<100)
SELECT TOP(1) s.SeriesID FROM Chain c
INNER JOIN dbo.TblItemCodeSeries s
ON s.SeriesID=c.ItemCodeSeriesID AND s.IsActive=1 AND s.Del=0
ORDER BY c.Depth OPTION(MAXRECURSION 200);", connection, transaction)
            command.Parameters.Add("@ID", SqlDbType.BigInt).Value = categoryID
            Dim value As Object = command.ExecuteScalar()
            If value Is Nothing OrElse value Is DBNull.Value Then Return 0
            Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Printer names are trimmed. An empty value and the fixed placeholder literal are both stored
    ''' as NULL, which LoadCategories reads back as an empty string.
    ''' </summary>
    Private Shared Sub AddCategoryPrinter(ByVal command As SqlCommand, ByVal parameterName As String,
        ByVal value As String)
        Dim normalized As String = (If(value, "")).Trim()
        If normalized = "بدون" Then normalized = ""
        command.Parameters.Add(parameterName, SqlDbType.NVarChar, -1).Value =
            If(normalized <> "", CType(normalized, Object), DBNull.Value)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the name is acceptable, or a ValidationFailed result keyed by
    ''' entityCode.
    ''' </summary>
    Private Shared Function ValidateName(ByVal name As String, ByVal entityCode As String) _
        As VelratoItemMasterSaveResult
        ' In VB a Nothing string equals an empty string, so a null name is reported as required
        ' before Length is read.
        If name = "" Then Return InvalidResult(entityCode & "_NAME_REQUIRED")
        If name.Length > MaximumMasterNameLength Then Return InvalidResult(entityCode & "_NAME_TOO_LONG")
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps a unique-key error to code or name by searching the message for the constraint name
    ''' known for the entity. Any other message, and any entity code not listed, falls through to a
    ''' name duplicate. The entity ID is 0 because the failing write may have been an insert.
    ''' </summary>
    Private Shared Function DuplicateFromException(ByVal ex As SqlException,
        ByVal entityCode As String) As VelratoItemMasterSaveResult
        Dim message As String = If(ex.Message, "")
        Dim codeConstraint As String = ""
        Dim nameConstraint As String = ""
        Select Case entityCode
            Case "ITEM_CATEGORY"
                codeConstraint = "UQ_TblItemCategory_CategoryCode"
                nameConstraint = "UX_TblItemCategory_ParentName"
            Case "ITEM_CODE_SERIES"
                codeConstraint = "UQ_TblItemCodeSeries_Code"
                nameConstraint = "UQ_TblItemCodeSeries_Name"
        End Select
        If codeConstraint <> "" AndAlso
                message.IndexOf(codeConstraint, StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return VelratoItemMasterSaveResult.Failure(
                SilaItemMasterSaveStatus.DuplicateCode, entityCode & "_CODE_DUPLICATE", 0)
        End If
        If nameConstraint <> "" AndAlso
                message.IndexOf(nameConstraint, StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return VelratoItemMasterSaveResult.Failure(
                SilaItemMasterSaveStatus.DuplicateName, entityCode & "_NAME_DUPLICATE", 0)
        End If
        Return VelratoItemMasterSaveResult.Failure(
            SilaItemMasterSaveStatus.DuplicateName, entityCode & "_NAME_DUPLICATE", 0)
    End Function

    ''' <summary>
    ''' 2601 and 2627 are SQL Server's error numbers for a duplicate key in a unique index and for a
    ''' unique or primary key constraint violation.
    ''' </summary>
    Private Shared Function IsDuplicate(ByVal ex As SqlException) As Boolean
        Return ex IsNot Nothing AndAlso (ex.Number = 2601 OrElse ex.Number = 2627)
    End Function

    ''' <summary>
    ''' Validation failures carry entity ID 0 unless the caller passes the ID of the row being
    ''' saved.
    ''' </summary>
    Private Shared Function InvalidResult(ByVal message As String,
        Optional ByVal entityID As Long = 0) As VelratoItemMasterSaveResult
        Return VelratoItemMasterSaveResult.Failure(
            SilaItemMasterSaveStatus.ValidationFailed, message, entityID)
    End Function

    Private Shared Function NotFoundResult(ByVal message As String,
        ByVal entityID As Long) As VelratoItemMasterSaveResult
        Return VelratoItemMasterSaveResult.Failure(SilaItemMasterSaveStatus.NotFound, message, entityID)
    End Function

    Private Shared Function ProtectedResult(ByVal message As String,
        ByVal entityID As Long) As VelratoItemMasterSaveResult
        Return VelratoItemMasterSaveResult.Failure(SilaItemMasterSaveStatus.Protected, message, entityID)
    End Function

    Private Shared Function NormalizeCode(ByVal value As String) As String
        Return (If(value, "")).Trim()
    End Function

    ''' <summary>
    ''' Category and series names go through SilaItemMasterCore.NormalizeLegacyDisplayName before
    ''' validation and comparison; store names are only trimmed.
    ''' </summary>
    Private Shared Function NormalizeName(ByVal value As String) As String
        Return SilaItemMasterCore.NormalizeLegacyDisplayName(value)
    End Function

    ''' <summary>
    ''' Compares ordinally and ignores case, treating Nothing as empty. Nothing and an empty string
    ''' are equal, and Tools matches TOOLS.
    ''' </summary>
    Private Shared Function SameText(ByVal left As String, ByVal right As String) As Boolean
        Return String.Equals((If(left, "")), (If(right, "")), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A DBNull or Nothing column value matches only a Long? with no value. Example: a Long?
    ''' holding 5 against DBNull is False, and against a boxed 5 is True.
    ''' </summary>
    Private Shared Function NullableLongEquals(ByVal left As Long?, ByVal right As Object) As Boolean
        If right Is Nothing OrElse right Is DBNull.Value Then Return left Is Nothing
        Return left IsNot Nothing AndAlso left.Value = Convert.ToInt64(right, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ReadNullableInt64(ByVal reader As SqlDataReader, ByVal ordinal As Integer) As Long?
        Return If(reader.IsDBNull(ordinal), CType(Nothing, Long?), reader.GetInt64(ordinal))
    End Function

    ''' <summary>
    ''' Null, empty or whitespace-only connection strings are rejected with an ArgumentException
    ''' before any connection object is created.
    ''' </summary>
    Private Shared Function RequireConnectionString(ByVal value As String) As String
        If String.IsNullOrWhiteSpace(value) Then
            Throw New ArgumentException("A SQL connection string is required.", "connectionString")
        End If
        Return value
    End Function
End Class
