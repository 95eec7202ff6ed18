' Maps import rows to item IDs in SQL Server by sending every distinct code, barcode, name or ID
' as parameters in chunked IN or VALUES queries. It then answers each row from the in-memory maps
' those queries produce. The instance methods run on the connection given to the constructor and
' return either normalized key to matching ID lists, or per-ID item and unit details. The shared
' ResolveRow and ResolveUnit methods read only those maps, so callers load the maps for all rows
' first and resolve each row afterwards. All keyed loads go through LoadKeyed and AddParameters,
' which split keys into chunks and number parameters per command.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class SilaImportItemLookup

    ''' <summary>
    ''' Caps the parameters in each command at 400, which keeps every chunk well under SQL Server's
    ''' limit of 2100 parameters per request.
    ''' </summary>
    Private Const ChunkSize As Integer = 400

    Private ReadOnly _connection As SqlConnection
    ''' <summary>
    ''' SQL fragment appended right after the Del test in each keyed query; it is built for alias
    ''' "i", so every query using it must alias TblItem as i.
    ''' </summary>
    Private ReadOnly _itemFilter As String

    Public Sub New(connection As SqlConnection, connectionString As String)
        _connection = connection
        _itemFilter = SilaItemMasterQueryHelper.StandardItemFilter(connectionString, "i")
    End Sub

    ''' <summary>
    ''' Parameters are NVarChar(50); the result is keyed by KeyOf of the stored ItemCode.
    ''' </summary>
    Public Function ByCodes(codes As IEnumerable(Of String)) As Dictionary(Of String, List(Of Long))
        Return LoadKeyed("SELECT i.ItemCode,i.ItemID FROM dbo.TblItem i " &
                         "WHERE ISNULL(i.Del,0)<>1" & _itemFilter & " AND i.ItemCode IN ({0})",
                         codes, SqlDbType.NVarChar, 50)
    End Function

    ''' <summary>
    ''' Only the first line of each name is sent. A stored name matches when its
    ''' whitespace-collapsed form equals a key, and the map is keyed by that collapsed form. The
    ''' VALUES join is used instead of IN because it compares against a computed column, not a plain
    ''' column.
    ''' </summary>
    Public Function ByNames(names As IEnumerable(Of String)) As Dictionary(Of String, List(Of Long))
        Dim collapsed As String = CollapsedSql("i.ItemName")
        Return LoadKeyed("SELECT x.CollapsedName,i.ItemID FROM dbo.TblItem i " &
                         "CROSS APPLY (SELECT " & collapsed & " CollapsedName) x " &
                         "JOIN (VALUES {0}) k(KeyName) ON k.KeyName=x.CollapsedName " &
                         "WHERE ISNULL(i.Del,0)<>1" & _itemFilter,
                         names.Select(AddressOf SilaImportTextNormalizer.FirstLine),
                         SqlDbType.NVarChar, 4000, True)
    End Function

    ''' <summary>
    ''' Builds a T-SQL expression that normalizes whitespace in a column. Tab, no-break space, CR
    ''' and LF become spaces. Each space then becomes NCHAR(1)+NCHAR(2), every NCHAR(2)+NCHAR(1)
    ''' pair is removed, and the remaining NCHAR(1)+NCHAR(2) turns back into one space. For example,
    ''' "a", three spaces, "b" becomes "a b". The result is then trimmed.
    ''' </summary>
    Friend Shared Function CollapsedSql(column As String) As String
        ' The binary collation makes each REPLACE match exact code points.
        Dim spaced As String = "REPLACE(REPLACE(REPLACE(REPLACE(" & column & " COLLATE Latin1_General_BIN," &
                               "NCHAR(9),N' '),NCHAR(160),N' '),NCHAR(13),N' '),NCHAR(10),N' ')"
        ' COLLATE DATABASE_DEFAULT gives the result the database collation for the join against
        ' the parameters.
        Return "(LTRIM(RTRIM(REPLACE(REPLACE(REPLACE(" & spaced & ",N' ',NCHAR(1)+NCHAR(2))," &
               "NCHAR(2)+NCHAR(1),N''),NCHAR(1)+NCHAR(2),N' '))) COLLATE DATABASE_DEFAULT)"
    End Function

    Public Function ByBarcodes(barcodes As IEnumerable(Of String), includeAlhozma As Boolean) As Dictionary(Of String, List(Of Long))
        Dim map As Dictionary(Of String, List(Of Long)) = LoadKeyed(
            "SELECT b.ItemBarcode,b.ItemID FROM dbo.TblBarcode b JOIN dbo.TblItem i ON i.ItemID=b.ItemID " &
            "WHERE ISNULL(i.Del,0)<>1" & _itemFilter & " AND b.ItemBarcode IN ({0})",
            barcodes, SqlDbType.NVarChar, 4000)
        ' Runs a second query against the Alhozma column with the same barcode list. It merges
        ' those IDs into the same map under the same keys without duplicates. A key found in both
        ' columns therefore yields the union of both ID sets.
        If includeAlhozma Then
            Dim extra As Dictionary(Of String, List(Of Long)) = LoadKeyed(
                "SELECT b.Alhozma,b.ItemID FROM dbo.TblBarcode b JOIN dbo.TblItem i ON i.ItemID=b.ItemID " &
                "WHERE ISNULL(i.Del,0)<>1" & _itemFilter & " AND b.Alhozma IN ({0})",
                barcodes, SqlDbType.NVarChar, 4000)
            For Each entry As KeyValuePair(Of String, List(Of Long)) In extra
                Dim target As List(Of Long) = Nothing
                If Not map.TryGetValue(entry.Key, target) Then
                    target = New List(Of Long)()
                    map.Add(entry.Key, target)
                End If
                For Each id As Long In entry.Value
                    If Not target.Contains(id) Then target.Add(id)
                Next
            Next
        End If
        Return map
    End Function

    ''' <summary>
    ''' Reuses LoadKeyed by casting ItemID to text as the key. The keys are discarded, leaving the
    ''' set of requested IDs that exist, are not deleted and pass the item filter.
    ''' </summary>
    Public Function ExistingIds(ids As IEnumerable(Of Long)) As HashSet(Of Long)
        Dim result As New HashSet(Of Long)()
        For Each entry As KeyValuePair(Of String, List(Of Long)) In LoadKeyed(
            "SELECT CAST(i.ItemID AS nvarchar(30)),i.ItemID FROM dbo.TblItem i " &
            "WHERE ISNULL(i.Del,0)<>1" & _itemFilter & " AND i.ItemID IN ({0})",
            ids.Select(Function(id As Long) id.ToString(CultureInfo.InvariantCulture)), SqlDbType.BigInt, 0)
            For Each id As Long In entry.Value
                result.Add(id)
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Loads any listed positive ID, deduplicated, with no Del or item-filter condition. IDs not
    ''' found are simply absent from the result.
    ''' </summary>
    Public Function LoadItems(ids As IEnumerable(Of Long)) As Dictionary(Of Long, SilaImportItemInfo)
        Dim result As New Dictionary(Of Long, SilaImportItemInfo)()
        Dim idList As List(Of Long) = ids.Where(Function(id As Long) id > 0).Distinct().ToList()
        For index As Integer = 0 To idList.Count - 1 Step ChunkSize
            Using command As New SqlCommand()
                command.Connection = _connection
                Dim placeholders As String = AddParameters(command, idList.Skip(index).Take(ChunkSize).Select(Function(id As Long) CObj(id)), SqlDbType.BigInt, 0)
                command.CommandText = "SELECT i.ItemID,ISNULL(i.ItemName,N''),ISNULL(i.ItemCode,N''),ISNULL(i.ItemStopHaraka,0)," &
                                      "ISNULL(i.ItemHasSlahia,0),ISNULL(i.ItemCost,0),ISNULL(i.ItemHasSerialNumber,0)" &
                                      " FROM dbo.TblItem i WHERE i.ItemID IN (" & placeholders & ")"
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        ' IsStopped is true for any nonzero value. HasSlahia and HasSerialNumber
                        ' are true only for exactly 1.
                        result(reader.GetInt64(0)) = New SilaImportItemInfo() With {
                            .ItemID = reader.GetInt64(0),
                            .ItemName = Convert.ToString(reader.GetValue(1), CultureInfo.InvariantCulture),
                            .ItemCode = Convert.ToString(reader.GetValue(2), CultureInfo.InvariantCulture),
                            .IsStopped = Convert.ToInt64(reader.GetValue(3), CultureInfo.InvariantCulture) <> 0,
                            .HasSlahia = Convert.ToInt64(reader.GetValue(4), CultureInfo.InvariantCulture) = 1,
                            .ItemCost = Convert.ToDecimal(reader.GetValue(5), CultureInfo.InvariantCulture),
                            .HasSerialNumber = Convert.ToInt64(reader.GetValue(6), CultureInfo.InvariantCulture) = 1}
                    End While
                End Using
            End Using
        Next
        Return result
    End Function

    ''' <summary>
    ''' Groups units by ItemID; an item with no TblUnity rows gets no entry. UnitName is trimmed.
    ''' </summary>
    Public Function LoadUnits(itemIds As IEnumerable(Of Long)) As Dictionary(Of Long, List(Of SilaImportUnitInfo))
        Dim result As New Dictionary(Of Long, List(Of SilaImportUnitInfo))()
        Dim idList As List(Of Long) = itemIds.Where(Function(id As Long) id > 0).Distinct().ToList()
        For index As Integer = 0 To idList.Count - 1 Step ChunkSize
            Using command As New SqlCommand()
                command.Connection = _connection
                Dim placeholders As String = AddParameters(command, idList.Skip(index).Take(ChunkSize).Select(Function(id As Long) CObj(id)), SqlDbType.BigInt, 0)
                ' The ORDER BY puts a default unit first within each item and then orders by
                ' UnitID. ResolveUnit's fallback relies on this order.
                command.CommandText = "SELECT u.UnitID,u.ItemID,ISNULL(u.UnitName,N''),ISNULL(u.UnitKmia,1),ISNULL(u.UnitDefult,0)" &
                                      " FROM dbo.TblUnity u WHERE u.ItemID IN (" & placeholders & ")" &
                                      " ORDER BY u.ItemID,u.UnitDefult DESC,u.UnitID"
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        Dim unit As New SilaImportUnitInfo() With {
                        .UnitID = Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture),
                        .ItemID = Convert.ToInt64(reader.GetValue(1), CultureInfo.InvariantCulture),
                        .UnitName = Convert.ToString(reader.GetValue(2), CultureInfo.InvariantCulture).Trim(),
                        .UnitKmia = Convert.ToDecimal(reader.GetValue(3), CultureInfo.InvariantCulture),
                        .IsDefault = Convert.ToInt64(reader.GetValue(4), CultureInfo.InvariantCulture) = 1}
                        Dim bucket As List(Of SilaImportUnitInfo) = Nothing
                        If Not result.TryGetValue(unit.ItemID, bucket) Then
                            bucket = New List(Of SilaImportUnitInfo)()
                            result.Add(unit.ItemID, bucket)
                        End If
                        bucket.Add(unit)
                    End While
                End Using
            End Using
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns the matched ItemID, or 0 after adding an error to the row. Probes are built in
    ''' priority order: code, ID, barcode, name. Only identifiers present on the row get a probe,
    ''' and an empty probe means "not found". The first probe with any match decides the result.
    ''' </summary>
    Public Shared Function ResolveRow(row As SilaImportRow,
        byCode As Dictionary(Of String, List(Of Long)),
        existingIds As HashSet(Of Long),
        byBarcode As Dictionary(Of String, List(Of Long)),
        byName As Dictionary(Of String, List(Of Long)),
        Optional reportMissing As Boolean = True,
        Optional idNameOf As Func(Of Long, String) = Nothing) As Long

        Dim probes As New List(Of Tuple(Of String, List(Of Long)))()
        Dim codeText As String = row.GetText("ItemCode")
        If codeText <> "" Then probes.Add(Tuple.Create("ItemCode", Lookup(byCode, codeText)))
        Dim idValue As Long = row.GetLong("ItemID")
        ' An ID counts as a one-element match only if ExistingIds confirmed it.
        If idValue > 0 Then probes.Add(Tuple.Create("ItemID", If(existingIds.Contains(idValue), New List(Of Long)(New Long() {idValue}), New List(Of Long)())))
        Dim barcodeText As String = row.GetText("ItemBarcode")
        If barcodeText <> "" Then
            probes.Add(Tuple.Create("ItemBarcode", Lookup(byBarcode, barcodeText)))
        End If
        Dim firstName As String = SilaImportTextNormalizer.FirstLine(row.GetText("ItemName"))
        If firstName <> "" Then probes.Add(Tuple.Create("ItemName", Lookup(byName, firstName)))
        If probes.Count = 0 Then
            row.AddError("ItemName", "حدد الصنف بالكود أو الرقم أو الباركود أو الاسم.")
            Return 0
        End If
        ' Records the index of the first probe with exactly one match. It is -2 when the first
        ' non-empty probe is ambiguous, and -1 when every probe is empty.
        Dim unique As Integer = -1
        For index As Integer = 0 To probes.Count - 1
            If probes(index).Item2.Count = 1 Then
                unique = index
                Exit For
            ElseIf probes(index).Item2.Count > 1 Then
                unique = -2
                Exit For
            End If
        Next
        ' A unique ID match is checked against the typed name when a name lookup is supplied. If
        ' the stored name differs under both KeyOf and TolerantKey, the ID probe is dropped with a
        ' warning, so barcode or name decide instead. A name probe always exists here, so probes
        ' never becomes empty.
        If unique >= 0 AndAlso probes(unique).Item1 = "ItemID" AndAlso firstName <> "" AndAlso idNameOf IsNot Nothing Then
            Dim storedName As String = idNameOf(probes(unique).Item2(0))
            If storedName <> "" AndAlso Not SameItemName(storedName, firstName) Then
                row.AddWarning("ItemID", "رقم الصنف لا يطابق اسمه في هذه الشركة؛ اعتُمد الاسم.")
                probes.RemoveAt(unique)
            End If
        End If
        ' Earlier probes win even over later ones that would succeed. For example, if the barcode
        ' matches two items and the name matches one, the row still fails with an ambiguity error
        ' on ItemBarcode.
        For Each probe As Tuple(Of String, List(Of Long)) In probes
            If probe.Item2.Count = 1 Then Return probe.Item2(0)
            If probe.Item2.Count > 1 Then
                row.AddError(probe.Item1, "أكثر من صنف مطابق؛ استخدم الكود أو الباركود.")
                Return 0
            End If
        Next
        ' Every probe was empty. The error goes on the highest-priority field the row supplied,
        ' and callers can suppress it with reportMissing.
        If reportMissing Then
            row.AddError(probes(0).Item1, "الصنف غير موجود. أضفه أولاً من استيراد الأصناف.")
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Two names count as the same if they agree under either normalization.
    ''' </summary>
    Private Shared Function SameItemName(stored As String, typed As String) As Boolean
        Return SilaImportTextNormalizer.KeyOf(stored) = SilaImportTextNormalizer.KeyOf(typed) OrElse
            SilaImportTextNormalizer.TolerantKey(stored) = SilaImportTextNormalizer.TolerantKey(typed)
    End Function

    ''' <summary>
    ''' Returns Nothing after adding an error when the item has no units or the named unit is
    ''' absent. A blank UnitName picks the first default unit, or else the first unit.
    ''' </summary>
    Public Shared Function ResolveUnit(row As SilaImportRow, units As List(Of SilaImportUnitInfo)) As SilaImportUnitInfo
        If units Is Nothing OrElse units.Count = 0 Then
            row.AddError("UnitName", "الصنف بلا وحدة معرفة.")
            Return Nothing
        End If
        Dim unitName As String = row.GetText("UnitName")
        If unitName = "" Then
            For Each candidate As SilaImportUnitInfo In units
                If candidate.IsDefault Then Return candidate
            Next
            Return units(0)
        End If
        For Each candidate As SilaImportUnitInfo In units
            ' Compares the cleaned stored name with the row text using current-culture,
            ' case-insensitive rules.
            If String.Equals(SilaImportTextNormalizer.Clean(candidate.UnitName), unitName, StringComparison.CurrentCultureIgnoreCase) Then
                Return candidate
            End If
        Next
        row.AddError("UnitName", "الوحدة غير معرفة لهذا الصنف.")
        Return Nothing
    End Function

    ''' <summary>
    ''' Normalizes the key with KeyOf, the same function LoadKeyed applies to database keys. A
    ''' missing key or null map yields an empty list.
    ''' </summary>
    Private Shared Function Lookup(map As Dictionary(Of String, List(Of Long)), key As String) As List(Of Long)
        Dim bucket As List(Of Long) = Nothing
        If map IsNot Nothing AndAlso map.TryGetValue(SilaImportTextNormalizer.KeyOf(key), bucket) Then Return bucket
        Return New List(Of Long)()
    End Function

    ''' <summary>
    ''' Runs sqlTemplate once per chunk, with {0} replaced by the chunk's parameter list. Every
    ''' row's first column becomes a KeyOf key and its second column an ID. Each key keeps its IDs
    ''' without duplicates, and keys compare ordinally.
    ''' </summary>
    Private Function LoadKeyed(sqlTemplate As String, keys As IEnumerable(Of String),
                               dbType As SqlDbType, size As Integer,
                               Optional asValuesRows As Boolean = False) As Dictionary(Of String, List(Of Long))
        Dim result As New Dictionary(Of String, List(Of Long))(StringComparer.Ordinal)
        ' Keys are cleaned, blanks are dropped and case-insensitive duplicates are removed before
        ' chunking, so each distinct key is sent once.
        Dim keyList As List(Of String) = keys.Select(Function(key As String) SilaImportTextNormalizer.Clean(key)).Where(Function(key As String) key <> "").Distinct(StringComparer.OrdinalIgnoreCase).ToList()
        For index As Integer = 0 To keyList.Count - 1 Step ChunkSize
            Using command As New SqlCommand()
                command.Connection = _connection
                Dim chunk As List(Of String) = keyList.Skip(index).Take(ChunkSize).ToList()
                Dim values As IEnumerable(Of Object)
                ' BigInt keys arrive as invariant-culture text and are parsed back to Long for the
                ' parameter values.
                If dbType = SqlDbType.BigInt Then
                    values = chunk.Select(Function(key As String) CObj(Long.Parse(key, CultureInfo.InvariantCulture)))
                Else
                    values = chunk.Select(Function(key As String) CObj(key))
                End If
                Dim placeholders As String = AddParameters(command, values, dbType, size)
                ' Turns "@p0,@p1" into "(@p0),(@p1)" so the list forms one-column rows for a
                ' VALUES table.
                If asValuesRows Then placeholders = "(" & placeholders.Replace(",", "),(") & ")"
                command.CommandText = String.Format(CultureInfo.InvariantCulture, sqlTemplate, placeholders)
                command.CommandTimeout = 120
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        ' A NULL key column cannot produce a map key, so the row is skipped.
                        If reader.IsDBNull(0) Then Continue While
                        Dim rowKey As String = SilaImportTextNormalizer.KeyOf(Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture))
                        Dim rowId As Long = Convert.ToInt64(reader.GetValue(1), CultureInfo.InvariantCulture)
                        Dim bucket As List(Of Long) = Nothing
                        If Not result.TryGetValue(rowKey, bucket) Then
                            bucket = New List(Of Long)()
                            result.Add(rowKey, bucket)
                        End If
                        If Not bucket.Contains(rowId) Then bucket.Add(rowId)
                    End While
                End Using
            End Using
        Next
        Return result
    End Function

    Private Shared Function AddParameters(command As SqlCommand, values As IEnumerable(Of Object),
                                          dbType As SqlDbType, size As Integer) As String
        Dim parameters As New List(Of String)()
        For Each value As Object In values
            Dim parameterName As String = "@p" & parameters.Count.ToString(CultureInfo.InvariantCulture)
            Dim parameter As SqlParameter = command.Parameters.Add(parameterName, dbType)
            ' A size of 0, as passed for BigInt, leaves the parameter size unset.
            If size > 0 Then parameter.Size = size
            parameter.Value = value
            parameters.Add(parameterName)
        Next
        Return String.Join(",", parameters.ToArray())
    End Function

End Class
