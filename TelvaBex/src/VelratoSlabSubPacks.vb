' Manages sub-packs: groups of two or more unsold slabs of one item that share the same trimmed
' Alhozma value and are tagged with a common SubPackCode. Create checks and tags the rows inside a
' serializable transaction. Dissolve and DissolveSingletons clear tags. On the sales side,
' ApplyApprovedState calls ShortageText before it marks a document's slabs sold, so a sub-pack is
' not split unless the caller allows it. ReleaseDocument and the non-sale branch share
' SoldElsewhereSql, which keeps a slab marked sold while another approved sale document still
' lists it. IsReady guards every method that touches SubPackCode and caches only positive results.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq

Public NotInheritable Class VelratoSlabSubPacks

    ''' <summary>
    ''' Key passed to SilaPermissionEvaluator by CanSplit; its ExecuteAllowed flag is the result.
    ''' </summary>
    Public Const SplitPermissionKey As String = "sales.marble.subpack.split"

    Private Const SoldElsewhereSql As String =
        "EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h2 JOIN dbo.TblFatora f2 ON f2.FatoraID=h2.FatoraID" &
        " AND f2.DocumentType=h2.DocumentType JOIN dbo.TblSheet s2 ON s2.SheetID=f2.DocumentType" &
        " WHERE h2.CysarexBarcodeID=b.BarcodeID AND NOT(h2.FatoraID=@invoice AND h2.DocumentType=@sheet)" &
        " AND ISNULL(f2.DocumentWait,1)=0 AND ISNULL(f2.Del,0)=0 AND s2.DocumentType=1" &
        " AND ISNULL(f2.FatoraType,0)<>2)"

    Private Const DocumentSlabsSql As String =
        "SELECT h.CysarexBarcodeID FROM dbo.TblFatoraHaraka h" &
        " WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND ISNULL(h.CysarexBarcodeID,0)<>0"

    ''' <summary>
    ''' Keyed by "DataSource|Database" and case-insensitive. Only True is ever stored, so a database
    ''' without the column is queried again on each call until it is upgraded.
    ''' </summary>
    Private Shared ReadOnly ReadyDatabases As New ConcurrentDictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub


    ''' <summary>
    ''' Reports whether dbo.TblBarcode has the SubPackCode column; COL_LENGTH returns NULL when it
    ''' does not. The check runs on the caller's connection and transaction.
    ''' </summary>
    Public Shared Function IsReady(ByVal con As SqlConnection, ByVal tx As SqlTransaction) As Boolean
        Dim key = con.DataSource & "|" & con.Database
        Dim ready As Boolean
        If ReadyDatabases.TryGetValue(key, ready) AndAlso ready Then Return True

        Using cmd = New SqlCommand(
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblBarcode',N'SubPackCode') IS NULL THEN 0 ELSE 1 END", con, tx)
            Dim present = Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
            If present Then ReadyDatabases(key) = True
            Return present
        End Using
    End Function

    ''' <summary>
    ''' Any failure while evaluating the permission is logged and treated as denied.
    ''' </summary>
    Public Shared Function CanSplit() As Boolean
        Try
            Return SilaPermissionEvaluator.Evaluate(SplitPermissionKey, False).ExecuteAllowed
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "VelratoSlabSubPacks.CanSplit", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Drops null input, non-positive ids and duplicates, and keeps the first-seen order. For
    ''' example {5, 0, 5, -2, 7} gives {5, 7}.
    ''' </summary>
    Private Shared Function IdList(ByVal ids As IEnumerable(Of Long)) As List(Of Long)
        Dim result As New List(Of Long)()
        If ids Is Nothing Then Return result
        For Each id As Long In ids
            If id > 0 AndAlso Not result.Contains(id) Then result.Add(id)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Builds the comma list that is spliced into the IN clauses. Values are Longs formatted with
    ''' invariant culture, so the list holds only digits, minus signs and commas. An empty list
    ''' would give "IN ()", so callers check the count first.
    ''' </summary>
    Private Shared Function InList(ByVal ids As List(Of Long)) As String
        Return String.Join(",", ids.ConvertAll(Of String)(
            Function(id As Long) id.ToString(CultureInfo.InvariantCulture)).ToArray())
    End Function

    ''' <summary>
    ''' Returns an empty string and sets code on success. Otherwise it returns a user-facing message
    ''' and code stays empty.
    ''' </summary>
    Public Shared Function Create(ByVal connectionString As String, ByVal itemId As Long,
                                   ByVal barcodeIds As IEnumerable(Of Long), ByRef code As String) As String
        code = String.Empty
        Dim ids = IdList(barcodeIds)
        ' A sub-pack needs at least two distinct positive slab ids.
        If itemId <= 0 OrElse ids.Count < 2 Then Return "أشّر على لوحين أو أكثر من الحزمة نفسها ثم اضغط «حزمة فرعية»."

        Using con As New SqlConnection(connectionString)
            con.Open()
            ' Serializable isolation with UPDLOCK and HOLDLOCK keeps the chosen rows and the
            ' probed code range locked until commit. Two concurrent calls therefore cannot claim
            ' the same slab or the same suffix. Any early Return disposes the transaction without
            ' committing, which rolls it back.
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                If Not IsReady(con, tx) Then Return "تحتاج الشركة تحديث قاعدة البيانات لاستعمال الحزم الفرعية. أعد تسجيل الدخول ثم حاول مرة أخرى."

                Dim rows As New DataTable()
                Using cmd = New SqlCommand(
                    "SELECT BarcodeID,LTRIM(RTRIM(ISNULL(Alhozma,N''))) AS Pack,ISNULL(BarcodeSale,0) AS Sold," &
                    "ISNULL(SubPackCode,N'') AS Code FROM dbo.TblBarcode WITH(UPDLOCK,HOLDLOCK)" &
                    " WHERE ItemID=@item AND BarcodeID IN (" & InList(ids) & ")", con, tx)
                    cmd.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                    Using da = New SqlDataAdapter(cmd)
                        da.Fill(rows)
                    End Using
                End Using
                ' Fewer rows than ids means some ids are missing or belong to another item.
                If rows.Rows.Count <> ids.Count Then Return "تغيرت الألواح منذ عرضها. أعد فتح الشاشة ثم حاول مرة أخرى."

                Dim packs As New HashSet(Of String)(StringComparer.Ordinal)
                For Each row As DataRow In rows.Rows
                    packs.Add(Convert.ToString(row("Pack"), CultureInfo.InvariantCulture))
                    ' A slab with any non-zero BarcodeSale, or one that already has a code, blocks
                    ' the whole request.
                    If Convert.ToDecimal(row("Sold"), CultureInfo.InvariantCulture) <> 0D Then
                        Return "اللوح المباع لا يدخل في حزمة فرعية. أزل التأشير عن الألواح المباعة."
                    End If
                    If Convert.ToString(row("Code"), CultureInfo.InvariantCulture).Length > 0 Then
                        Return "بعض الألواح المؤشَّر عليها ضمن حزمة فرعية أصلًا. فكّها أولًا ثم أعد التجميع."
                    End If
                Next
                ' All slabs must share exactly one pack value, and that value must not be blank
                ' after trimming.
                If packs.Count <> 1 OrElse packs.Contains(String.Empty) Then
                    Return "الحزمة الفرعية تكون من ألواح الحزمة نفسها. أشّر على ألواح حزمة واحدة."
                End If

                ' The set holds exactly one element here; the loop just reads it out.
                Dim pack As String = String.Empty
                For Each existing In packs
                    pack = existing
                Next

                ' Takes the lowest n for which pack-n is unused by this item, so gaps are reused.
                ' For pack "A7" with A7-1 and A7-3 taken, n stops at 2 and the code is "A7-2". The
                ' UPDATE repeats the unsold and untagged checks, and @@ROWCOUNT is returned to
                ' confirm that every slab was tagged.
                Using cmd = New SqlCommand(
                    "DECLARE @n int=1,@code nvarchar(400),@rows int;" &
                    "WHILE EXISTS(SELECT 1 FROM dbo.TblBarcode WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@item AND SubPackCode=@pack+N'-'+CONVERT(nvarchar(12),@n)) SET @n=@n+1;" &
                    "SET @code=@pack+N'-'+CONVERT(nvarchar(12),@n);" &
                    "UPDATE dbo.TblBarcode SET SubPackCode=@code WHERE ItemID=@item AND BarcodeID IN (" & InList(ids) & ")" &
                    " AND ISNULL(BarcodeSale,0)=0 AND SubPackCode IS NULL;" &
                    "SET @rows=@@ROWCOUNT;SELECT @code AS Code,@rows AS Rows;", con, tx)
                    cmd.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                    ' 380 characters plus the dash and up to 12 digits fits within the
                    ' 400-character @code variable.
                    cmd.Parameters.Add("@pack", SqlDbType.NVarChar, 380).Value = pack
                    Using reader = cmd.ExecuteReader()
                        ' A row count below ids.Count leaves without Commit, so the partial
                        ' tagging is rolled back.
                        If Not reader.Read() OrElse reader.GetInt32(1) <> ids.Count Then
                            Return "تغيرت الألواح منذ عرضها. أعد فتح الشاشة ثم حاول مرة أخرى."
                        End If
                        code = reader.GetString(0)
                    End Using
                End Using
                tx.Commit()
            End Using
        End Using
        Return String.Empty
    End Function

    ' ============================================================
    ' تفكيك حزمة فرعية
    ' ============================================================
    Public Shared Function Dissolve(ByVal connectionString As String, ByVal itemId As Long,
                                    ByVal barcodeIds As IEnumerable(Of Long)) As Integer
        ' Returns the number of rows cleared, or 0 for empty input or a database without the
        ' column. Selecting any single slab frees its whole sub-pack: picking one member of A7-2
        ' clears the code on every A7-2 row of the item. This runs without a transaction.
        Dim ids = IdList(barcodeIds)
        If itemId <= 0 OrElse ids.Count = 0 Then Return 0

        Using con As New SqlConnection(connectionString)
            con.Open()
            If Not IsReady(con, Nothing) Then Return 0
            Using cmd = New SqlCommand(
                "UPDATE dbo.TblBarcode SET SubPackCode=NULL WHERE ItemID=@item AND SubPackCode IN" &
                " (SELECT SubPackCode FROM dbo.TblBarcode WHERE ItemID=@item AND SubPackCode IS NOT NULL" &
                " AND BarcodeID IN (" & InList(ids) & "))", con)
                cmd.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Clears codes that only one slab of the item still carries, because a sub-pack needs at least
    ''' two. It runs inside the caller's transaction.
    ''' </summary>
    Friend Shared Sub DissolveSingletons(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal itemId As Long)
        If Not IsReady(con, tx) Then Return
        Using cmd = New SqlCommand(
            "UPDATE dbo.TblBarcode SET SubPackCode=NULL WHERE ItemID=@item AND SubPackCode IN" &
            " (SELECT SubPackCode FROM dbo.TblBarcode WHERE ItemID=@item AND SubPackCode IS NOT NULL" &
            " GROUP BY SubPackCode HAVING COUNT(*)<2)", con, tx)
            cmd.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' CTE t collects each distinct item and sub-pack that has a slab on the document. CTE m lists
    ''' every member of those sub-packs and flags one as Missing when it is unsold and not on the
    ''' document. Only groups with a missing member are reported. Example: a 3-slab sub-pack with 2
    ''' slabs on the invoice and the third unsold gives missing 1 of 3. If the third were already
    ''' sold, nothing would be reported.
    ''' </summary>
    Friend Shared Function ShortageText(ByVal con As SqlConnection, ByVal tx As SqlTransaction,
                                         ByVal invoice As Long, ByVal sheet As Long) As String
        If invoice <= 0 OrElse sheet <= 0 OrElse Not IsReady(con, tx) Then Return String.Empty
        Dim lines As New List(Of String)()
        Using cmd = New SqlCommand(
            ";WITH t AS (SELECT DISTINCT b.ItemID,b.SubPackCode FROM dbo.TblFatoraHaraka h" &
            " JOIN dbo.TblBarcode b ON b.BarcodeID=h.CysarexBarcodeID" &
            " WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet" &
            " AND ISNULL(h.CysarexBarcodeID,0)<>0 AND b.SubPackCode IS NOT NULL) ," &
            "m AS (SELECT t.ItemID,t.SubPackCode,CASE WHEN ISNULL(s.BarcodeSale,0)=0 AND x.CysarexBarcodeID IS NULL" &
            " THEN 1 ELSE 0 END AS Missing FROM t JOIN dbo.TblBarcode s ON s.ItemID=t.ItemID AND s.SubPackCode=t.SubPackCode" &
            " OUTER APPLY (SELECT TOP(1) h.CysarexBarcodeID FROM dbo.TblFatoraHaraka h" &
            " WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND h.CysarexBarcodeID=s.BarcodeID) x)" &
            " SELECT m.SubPackCode,MAX(ISNULL(i.ItemName,N'')) AS ItemName,SUM(m.Missing) AS Missing," &
            "COUNT(*) AS Total FROM m LEFT JOIN dbo.TblItem i ON i.ItemID=m.ItemID" &
            " GROUP BY m.ItemID,m.SubPackCode HAVING SUM(m.Missing)>0 ORDER BY m.SubPackCode", con, tx)
            cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
            cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    ' ChrW(8206) is the Unicode left-to-right mark; it keeps codes such as "A7-2"
                    ' in order inside the Arabic text.
                    Dim item = Convert.ToString(reader.GetValue(1), CultureInfo.CurrentCulture).Trim()
                    lines.Add("• الحزمة الفرعية " & ChrW(8206) & reader.GetString(0) & ChrW(8206) &
                              If(item.Length > 0, " (" & item & ")", "") & ": ينقصها " &
                              Convert.ToInt32(reader.GetValue(2), CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture) &
                              " من " & Convert.ToInt32(reader.GetValue(3), CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture) &
                              " ألواح.")
                End While
            End Using
        End Using
        ' An empty string means no sub-pack is split, or the check could not run.
        If lines.Count = 0 Then Return String.Empty
        Return "ألواح الحزمة الفرعية تُباع معًا، وهذه الفاتورة تفصلها:" & Environment.NewLine &
               String.Join(Environment.NewLine, lines.ToArray()) & Environment.NewLine &
               "أضف الألواح الناقصة إلى الفاتورة أو احذف ألواح الحزمة منها، " &
               "أو يعتمدها من لديه صلاحية «السماح ببيع الحزم الفرعية مفصلة»."
    End Function

    ''' <summary>
    ''' Same check on a fresh connection with no transaction.
    ''' </summary>
    Public Shared Function ReadShortageText(ByVal connectionString As String, ByVal invoice As Long, ByVal sheet As Long) As String
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return ShortageText(con, Nothing, invoice, sheet)
        End Using
    End Function

    ''' <summary>
    ''' Only kinds 1 and 3 are handled. Kind 1 with a FatoraType other than 2 marks the document's
    ''' slabs sold. Kind 3, and kind 1 with FatoraType 2, clear the flags on slabs that no other
    ''' approved sale holds. A split sub-pack throws InvalidOperationException carrying the shortage
    ''' text, and the caller's transaction is expected to undo its own work. allowSplit skips that
    ''' check.
    ''' </summary>
    Friend Shared Sub ApplyApprovedState(ByVal con As SqlConnection, ByVal tx As SqlTransaction,
                                         ByVal invoice As Long, ByVal sheet As Long, ByVal kind As Integer,
                                         ByVal fatoraType As Decimal, ByVal allowSplit As Boolean)
        If kind <> 1 AndAlso kind <> 3 Then Return
        Dim sale = kind = 1 AndAlso fatoraType <> 2D
        If sale AndAlso Not allowSplit Then
            Dim text = ShortageText(con, tx, invoice, sheet)
            If text.Length > 0 Then Throw New InvalidOperationException(text)
        End If
        ' The <>1 and <>0 guards skip rows already in the target state.
        Using cmd = New SqlCommand(If(sale,
            "UPDATE b SET BarcodeSale=1 FROM dbo.TblBarcode b" &
            " WHERE b.BarcodeID IN (SELECT h.CysarexBarcodeID FROM dbo.TblFatoraHaraka h" &
            " WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND ISNULL(h.CysarexBarcodeID,0)<>0)" &
            " AND ISNULL(b.BarcodeSale,0)<>1",
            "UPDATE b SET BarcodeSale=0 FROM dbo.TblBarcode b" &
            " WHERE b.BarcodeID IN (SELECT h.CysarexBarcodeID FROM dbo.TblFatoraHaraka h" &
            " WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND ISNULL(h.CysarexBarcodeID,0)<>0)" &
            " AND ISNULL(b.BarcodeSale,0)<>0 AND NOT " & SoldElsewhereSql), con, tx)
            cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
            cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Same clearing as the non-sale branch of ApplyApprovedState, with no permission or IsReady
    ''' check, because only BarcodeSale is touched.
    ''' </summary>
    Friend Shared Sub ReleaseDocument(ByVal con As SqlConnection, ByVal tx As SqlTransaction,
                                      ByVal invoice As Long, ByVal sheet As Long)
        Using cmd = New SqlCommand(
            "UPDATE b SET BarcodeSale=0 FROM dbo.TblBarcode b" &
            " WHERE b.BarcodeID IN (SELECT h.CysarexBarcodeID FROM dbo.TblFatoraHaraka h" &
            " WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND ISNULL(h.CysarexBarcodeID,0)<>0)" &
            " AND ISNULL(b.BarcodeSale,0)<>0 AND NOT " & SoldElsewhereSql, con, tx)
            cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
            cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            cmd.ExecuteNonQuery()
        End Using
    End Sub

End Class
