' Builds what a branch sends for item and account cards and reads the headers of stored documents.
' For an item edit it compares recorded "before" text against live table rows and adds field, unit
' and barcode changes to the model. For a new card it reads the card's values right away and
' returns a function that later fills in the ref, device and time and builds the payload. Every
' query goes through ScalarOf or Table, and ScalarOf opens its own connection for each call.
' CardFieldText and ChangeToken turn values to and from the text forms that the field diffs
' compare.
Imports System.Data.SqlClient
Imports System.Globalization
Imports ZaldaTor.Core

Partial Public NotInheritable Class SilaBranchOutbox

    Partial Private NotInheritable Class Builder

        ''' <summary>
        ''' Each of the four sections runs only when its key ("default_unit", "image", "units",
        ''' "barcodes") is in the recorded values, so a part with no before-record adds no changes.
        ''' Results are appended to model.Changes, model.Units and model.Barcodes.
        ''' </summary>
        Private Sub FillItemEdit(ByVal model As VelratoBranchCardEdit, ByVal itemId As Long, ByVal card As DataRow, ByVal old As Dictionary(Of String, String), ByVal oldBin As Dictionary(Of String, Byte()))
            Dim uText As String = Nothing
            If old.TryGetValue("default_unit", uText) Then
                ' The live default unit name is trimmed and NULL becomes empty. A change is added
                ' only when the live name is non-empty and differs ordinally, so a recorded "Box"
                ' against an empty live name adds nothing.
                Dim cur = Convert.ToString(ScalarOf("SELECT TOP(1) LTRIM(RTRIM(ISNULL(UnitName, N''))) FROM dbo.TblUnity WHERE ItemID = @i AND UnitDefult = 1", "@i", itemId), Inv)
                If Not String.Equals(uText, cur, StringComparison.Ordinal) AndAlso cur.Length > 0 Then
                    model.Changes.Add(New VelratoBranchFieldChange("unit_name", uText, cur))
                End If
            End If
            ' Images are compared by lowercase SHA-256 hex, and both sides map empty or missing
            ' bytes to "", so two missing images count as equal. The change carries the old hash
            ' but the full new image as Base64, or "" when the image was removed.
            If card.Table.Columns.Contains("ItemImage") AndAlso oldBin.ContainsKey("image") Then
                Dim oldB = oldBin("image"), newB = If(IsDBNull(card("ItemImage")), Nothing, TryCast(card("ItemImage"), Byte()))
                Dim oldH = If(oldB Is Nothing OrElse oldB.Length = 0, "", VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(oldB)).ToLowerInvariant())
                If Not String.Equals(oldH, ImageHashText(newB), StringComparison.Ordinal) Then
                    Dim newText = If(newB Is Nothing OrElse newB.Length = 0, "", Convert.ToBase64String(newB))
                    model.Changes.Add(New VelratoBranchFieldChange("image", oldH, newText))
                End If
            End If
            Dim uTextU As String = Nothing
            If old.TryGetValue("units", uTextU) Then
                Dim oldU As New Dictionary(Of Long, String())()
                ' Recorded units are newline-separated rows of five pipe-separated fields: id,
                ' name, factor, price and a flag kept at index 3. Rows with another field count or
                ' an id that fails NumberStyles.None (a sign or spaces, as in "-7" or " 7") are
                ' skipped, and a repeated id keeps its last row.
                Dim uRows = uTextU.Split(New Char() {ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
                For Each uRec In uRows
                    Dim f = uRec.Split({ChrW(124)})
                    Dim uid As Long
                    If f.Length = 5 AndAlso Long.TryParse(f(0), NumberStyles.None, Inv, uid) Then oldU(uid) = New String() {f(1), f(2), f(3), f(4)}
                Next
                ' Factor and price are formatted as decimal(19,3) text so they match the recorded
                ' text; a price of 12 reads "12.000".
                Dim tu = Table("SELECT UnitID, RTRIM(CONVERT(nvarchar(max), ISNULL(UnitName, N''))) UnitName, CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(UnitKmia, 0))) Factor, CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(UnitSar, 0))) Price FROM dbo.TblUnity WHERE ItemID = @i ORDER BY UnitID", "@i", itemId)
                Dim cur As New HashSet(Of Long)()
                For Each row1 As DataRow In tu.Rows
                    Dim uid = VelratoBranchOutboxReader.Lng(row1("UnitID"))
                    cur.Add(uid)
                    Dim op As String() = Nothing
                    ' A live unit with no recorded row is reported as an add, carrying its name,
                    ' factor and price but no UnitId.
                    If Not oldU.TryGetValue(uid, op) Then
                        model.Units.Add(New VelratoBranchUnitChange() With {.Op = "add", _
                            .Name = Convert.ToString(row1("UnitName"), Inv), _
                            .Factor = Convert.ToString(row1("Factor"), Inv), _
                            .Price = Convert.ToString(row1("Price"), Inv)})
                    Else
                        ' The three fields are compared in the order name, factor, price, and
                        ' every field that differs goes into one "change" record for the unit. The
                        ' record is created only at the first difference, so an unchanged unit
                        ' adds nothing. A recorded price "5.000" against a live "5.500" gives one
                        ' change with a single price entry.
                        Dim uN = New String() {"name", "factor", "price"}
                        Dim changed As VelratoBranchUnitChange = Nothing
                        For i As Integer = 0 To 2
                            Dim curVal As String
                            Select Case i
                                Case 0 : curVal = Convert.ToString(row1("UnitName"), Inv)
                                Case 1 : curVal = Convert.ToString(row1("Factor"), Inv)
                                Case Else : curVal = Convert.ToString(row1("Price"), Inv)
                            End Select
                            If Not String.Equals(op(i), curVal, StringComparison.Ordinal) Then
                                If changed Is Nothing Then changed = New VelratoBranchUnitChange() With {.Op = "change", .UnitId = uid}
                                ' The new value is picked by i in the same way as curVal above.
                                changed.Changes.Add(New VelratoBranchFieldChange(uN(i), op(i), If(i = 0, CObj(Convert.ToString(row1("UnitName"), Inv)), If(i = 1, Convert.ToString(row1("Factor"), Inv), Convert.ToString(row1("Price"), Inv)))))
                            End If
                        Next
                        If changed IsNot Nothing Then model.Units.Add(changed)
                    End If
                Next
                For Each kv In oldU
                    ' The default unit is never dropped; only the extra units can be.
                    If Not cur.Contains(kv.Key) AndAlso kv.Value(3) <> "1" Then model.Units.Add(New VelratoBranchUnitChange() With {.Op = "remove", .UnitId = kv.Key})
                Next
            End If
            Dim bText As String = Nothing
            If old.TryGetValue("barcodes", bText) Then
                ' Each recorded barcode row is cut at its last pipe into code and unit id, so a
                ' pipe inside the code stays part of the code. A row whose only pipe is at
                ' position 0 is skipped, a unit id that does not parse becomes 0, and a repeated
                ' code keeps its last unit.
                Dim oldB As New Dictionary(Of String, Long)(StringComparer.Ordinal)
                Dim bRows = bText.Split(New Char() {ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
                For Each bRec In bRows
                    Dim head = SlabHead(bRec)
                    Dim sep = head.LastIndexOf(ChrW(124))
                    If sep > 0 Then
                        Dim uid As Long : Long.TryParse(head.Substring(sep + 1), NumberStyles.None, Inv, uid)
                        oldB(head.Substring(0, sep)) = uid
                    End If
                Next
                Dim curB As New HashSet(Of String)(StringComparer.Ordinal)
                ' A unit id is sent only for the seeded units; any other unit
                ' goes by name.
                Dim seededU As HashSet(Of Long) = SeededUnitIds(itemId)
                ' Only non-empty barcodes are read, in BarcodeID order, with the unit name looked
                ' up from TblUnity and an empty name when no unit matches.
                For Each r As DataRow In Table("SELECT CONVERT(nvarchar(100), ItemBarcode) Code, ISNULL(BarcodeUnitID, 0) Unit, RTRIM(CONVERT(nvarchar(50), ISNULL((SELECT TOP(1) u.UnitName FROM dbo.TblUnity u WHERE u.UnitID = dbo.TblBarcode.BarcodeUnitID), N''))) UnitName FROM dbo.TblBarcode WHERE ItemID = @i AND ISNULL(ItemBarcode, N'') <> N'' ORDER BY BarcodeID", "@i", itemId).Rows
                    Dim code = Convert.ToString(r("Code"), Inv)
                    curB.Add(code)
                    If Not oldB.ContainsKey(code) Then
                        Dim chg As New VelratoBranchBarcodeChange() With {.Op = "add", .Barcode = code}
                        Dim unit = VelratoBranchOutboxReader.Lng(r("Unit"))
                        ' If unit 4 is among the seeded ids, the add carries UnitId 4. If unit 9
                        ' is not seeded, or no seeded set exists, it carries the unit's name. Unit
                        ' 0 carries neither.
                        If unit > 0 AndAlso seededU IsNot Nothing AndAlso seededU.Contains(unit) Then
                            chg.UnitId = unit
                        ElseIf unit > 0 Then
                            chg.UnitName = Convert.ToString(r("UnitName"), Inv)
                        End If
                        model.Barcodes.Add(chg)
                    End If
                Next
                ' A recorded barcode that is no longer live is reported as a remove that holds
                ' only the code.
                For Each b In oldB.Keys
                    If Not curB.Contains(b) Then model.Barcodes.Add(New VelratoBranchBarcodeChange() With {.Op = "remove", .Barcode = b})
                Next
            End If
        End Sub

        ''' <summary>Unit ids recorded for the item card before the edit, or
        ''' Nothing when none were recorded.</summary>
        Private Function SeededUnitIds(ByVal itemId As Long) As HashSet(Of Long)
            ' Reads the recorded "units" text for family "I". Only the first pipe field of each
            ' row is parsed as an id; the other fields and the field count are not checked.
            Dim r = ScalarOf("SELECT ValueTxt FROM dbo.TblSilaBranchCardBefore WHERE Family = @f AND CardId = @i AND Name = N'units'", "@f", "I", "@i", itemId)
            If r Is Nothing OrElse IsDBNull(r) Then Return Nothing
            Dim res As New HashSet(Of Long)()
            For Each bRec In Convert.ToString(r, Inv).Split(New Char() {ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
                Dim sep = bRec.Split({ChrW(124)})
                Dim uid As Long
                If Long.TryParse(sep(0), NumberStyles.None, Inv, uid) Then res.Add(uid)
            Next
            Return res
        End Function

        ''' <summary>
        ''' After the SQL, args are read as name/value pairs. The loop stops at Length - 2, so a
        ''' trailing unpaired value is ignored, and a Nothing value is sent as DBNull. Each call
        ''' opens and closes its own connection with a 120-second command timeout.
        ''' </summary>
        Private Function ScalarOf(ByVal sql As String, ByVal ParamArray args() As Object) As Object
            Using cn = New SqlConnection(_cs)
                cn.Open()
                Using cm = New SqlCommand(sql, cn) With {.CommandTimeout = 120}
                    For i As Integer = 0 To args.Length - 2 Step 2
                        cm.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
                    Next
                    Return cm.ExecuteScalar()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Nothing or empty bytes give "", which matches the old-side hash in FillItemEdit.
        ''' </summary>
        Private Shared Function ImageHashText(ByVal bytes As Byte()) As String
            If bytes Is Nothing OrElse bytes.Length = 0 Then Return ""
            Return VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(bytes)).ToLowerInvariant()
        End Function

        ''' <summary>Normalizes a live field value into the text form the
        ''' field diffs compare in.</summary>
        Private Shared Function CardFieldText(ByVal field As SilaWebRequests.CardField, ByVal value As Object) As String
            Dim none = (value Is Nothing OrElse IsDBNull(value))
            ' "n" gives three decimals and NULL gives "0.000"; Decimal.Round rounds halves to
            ' even, so 1.0005 gives "1.000". "f" gives "1" only for a non-zero value, "i" turns
            ' NULL into "0", "d" gives yyyy-MM-dd or "", and any other type drops trailing spaces.
            Select Case field.Type
                Case "n"c : Return Decimal.Round(If(none, 0D, Convert.ToDecimal(value, Inv)), 3).ToString("0.000", Inv)
                Case "f"c : Return If(Not none AndAlso Convert.ToDecimal(value, Inv) <> 0D, "1", "0")
                Case "i"c : Return (If(none, 0L, Convert.ToInt64(value, Inv))).ToString(Inv)
                Case "d"c : Return If(none, "", Convert.ToDateTime(value, Inv).ToString("yyyy-MM-dd", Inv))
                Case Else : Return (If(none, "", Convert.ToString(value, Inv))).TrimEnd()
            End Select
        End Function

        ''' <summary>Turns a field change back into the token the web applies:
        ''' a Boolean for toggles, decimal text for numbers.</summary>
        Private Shared Function ChangeToken(ByVal field As SilaWebRequests.CardField, ByVal text As String) As Object
            ' This is the reverse of CardFieldText. A toggle is True only for the text "1". Empty
            ' number text counts as "0" and gives "0.000", while text that is not a number makes
            ' Decimal.Parse throw. For any other type Nothing becomes "".
            Select Case field.Type
                Case "f"c : Return text = "1"
                Case "n"c : Return Decimal.Round(Decimal.Parse(If(text = "", "0", text), Inv), 3).ToString("0.000", Inv)
                Case Else : Return If(text, "")
            End Select
        End Function

        ''' <summary>Plans one child creation (account or item) from the live
        ''' card. An account whose parent is not on the master yet keeps waiting.</summary>
        Private Function CardCreateBody(ByVal row As Row, ByVal spec As CardTableSpec, ByVal card As DataRow) As Func(Of String, String, DateTime, String)
            ' Family "A" plans an account; any other family falls through to the item path.
            If row.Family = "A" Then
                Dim cr As New VelratoBranchAccountCreate()
                cr.ParentId = 0
                ' ParentId stays 0 when the column is missing. A negative _treeMark turns off the
                ' waiting check below.
                If card.Table.Columns.Contains("TreeParentID") Then cr.ParentId = VelratoBranchOutboxReader.Lng(card("TreeParentID"))
                ' A parent above the tree mark has not reached the master yet.
                If cr.ParentId > 0 AndAlso _treeMark >= 0 AndAlso cr.ParentId > _treeMark Then Throw New CardStaysException(ReasonNewCard)
                cr.Name = TxtOf(card, "TreeName")
                cr.Mobile = TxtOf(card, "MobileNo")
                cr.CountryCode = TxtOf(card, "ContCode")
                cr.Address = TxtOf(card, "TreeAddress")
                ' notes are cut to five hundred characters
                cr.Note = Cut500(TxtOf(card, "TreeNote"))
                ' A negative currency id is clamped to 0.
                If card.Table.Columns.Contains("CurrID") Then cr.CurrencyId = CInt(Math.Max(0L, VelratoBranchOutboxReader.Lng(card("CurrID"))))
                ' The returned function sets Ref, Device and CapturedUtc on the same captured
                ' object each time it is called, then builds the JSON.
                Return Function(ref As String, device As String, stamp As DateTime) As String
                           cr.Ref = ref : cr.Device = device : cr.CapturedUtc = stamp
                           Return SilaBranchReplayPayloads.BuildAccountCreate(cr)
                       End Function
            End If
            Dim c As New SilaOfflineItemCardCapture() With {.Name = TxtOf(card, "ItemName"), .Code = TxtOf(card, "ItemCode"), .CanSeePrice = True}
            ' The id is clamped to 0 through Int32.MaxValue before CInt, so the conversion cannot
            ' overflow.
            If card.Table.Columns.Contains("ItemCategoryID") Then c.CategoryId = CInt(Math.Max(0L, Math.Min(2147483647L, VelratoBranchOutboxReader.Lng(card("ItemCategoryID")))))
            ' The category goes by its reference when one is known.
            If c.CategoryId > 0 Then
                Dim catName = CardRef("G", c.CategoryId)
                ' When CardRef finds a non-empty reference, the id is cleared so that only the
                ' reference is sent.
                If catName.Length > 0 Then c.CategoryRef = catName : c.CategoryId = 0
            End If
            If card.Table.Columns.Contains("ItemType") Then
                Dim t = TxtOf(card, "ItemType").Trim()
                ' "1" maps to "service", "0" to "item", and any other text to "".
                c.ItemType = If(t = "1", "service", If(t = "0", "item", ""))
            End If
            c.Price1 = Number3(card, "ItemSar") : c.Price2 = Number3(card, "ItemSarJ") : c.Price3 = Number3(card, "ItemSarJJ")
            c.ReorderLevel = Number3(card, "ItemMelsavelLow")
            ' Units come in UnitID order. The default unit becomes UnitName and every other unit
            ' is numbered u1, u2 and so on in that order. Default "Piece", then "Box" and
            ' "Carton", gives UnitName Piece, u1 Box and u2 Carton.
            Dim tu As DataTable = Table("SELECT UnitID, CASE WHEN ISNULL(UnitDefult, 0) = 1 THEN 1 ELSE 0 END IsDefault, RTRIM(CONVERT(nvarchar(max), ISNULL(UnitName, N''))) UnitName, CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(UnitKmia, 0))) Factor FROM dbo.TblUnity WHERE ItemID = @i ORDER BY UnitID", "@i", row.KeyId)
            Dim n As Integer = 0
            For Each r As DataRow In tu.Rows
                If Convert.ToInt32(VelratoBranchOutboxReader.Lng(r("IsDefault")), Inv) = 1 Then c.UnitName = Convert.ToString(r("UnitName"), Inv) Else n += 1 : c.Units.Add(New SilaOfflineItemUnit() With {.LineId = "u" & n.ToString(Inv), .Name = Convert.ToString(r("UnitName"), Inv), .Factor = Convert.ToString(r("Factor"), Inv)})
            Next
            ' With no default unit, the first unit by UnitID supplies the name and stays in Units
            ' as u1 as well.
            If c.UnitName.Length = 0 AndAlso tu.Rows.Count > 0 Then c.UnitName = Convert.ToString(tu.Rows(0)("UnitName"), Inv)
            ' At most ten barcodes are sent, the first ones by BarcodeID.
            For Each r As DataRow In Table("SELECT TOP(10) CONVERT(nvarchar(100), ItemBarcode) Code FROM dbo.TblBarcode WHERE ItemID = @i AND ISNULL(ItemBarcode, N'') <> N'' ORDER BY BarcodeID", "@i", row.KeyId).Rows
                c.Barcodes.Add(Convert.ToString(r("Code"), Inv))
            Next
            ' the new item's labels go along with the creation
            Dim labels = CreatedItemSlabs(row.KeyId)
            ' The card values are taken now. The JSON is built later from the ref, device and time
            ' passed in.
            Return Function(ref As String, device As String, stamp As DateTime) As String
                       c.Ref = ref : c.Device = device : c.CapturedUtc = stamp
                       Return WithItemSlabs(SilaOfflinePayloads.BuildItemCard(c), labels)
                   End Function
        End Function

        Private Shared Function TxtOf(ByVal card As DataRow, ByVal column As String) As String
            Return If(card.Table.Columns.Contains(column) AndAlso Not IsDBNull(card(column)), Convert.ToString(card(column), Inv).TrimEnd(), String.Empty)
        End Function

        ''' <summary>Cuts a note to five hundred characters.</summary>
        Private Shared Function Cut500(ByVal text As String) As String
            Dim t = If(text, String.Empty)
            Return If(t.Length <= 500, t, t.Substring(0, 500))
        End Function

        ''' <summary>A price or reorder level rounded to three decimals; empty
        ''' when the column is missing or NULL.</summary>
        Private Shared Function Number3(ByVal card As DataRow, ByVal column As String) As String
            Return If(card.Table.Columns.Contains(column) AndAlso Not IsDBNull(card(column)), Decimal.Round(Convert.ToDecimal(card(column), Inv), 3).ToString("0.000", Inv), String.Empty)
        End Function

        ''' <summary>
        ''' Each family query returns the same column names, so one reader fills the Header. F and E
        ''' are keyed by IDNumber and any other family by QaidID. When no row is found, the Header
        ''' is returned with Exists left False.
        ''' </summary>
        Private Function ReadHeader(ByVal row As Row) As Header
            Dim sql As String
            Select Case row.Family
                Case "F"
                    ' When busy-until is available, the busy flag counts only while the until time
                    ' is NULL or later than the current UTC time. Only this family computes
                    ' MoveLines and MaxItem.
                    sql = "SELECT h.FatoraID Id, h.DocumentType Sheet, ISNULL(s.DocumentType, 0) Kind, ISNULL(h.Del, 0) Del, ISNULL(h.DocumentWait, 0) Wait," & If(_hasBusyUntil.Value, " CASE WHEN ISNULL(h.FatoraBusy, 0) <> 0 AND (h.FatoraBusyUntil IS NULL OR h.FatoraBusyUntil > GETUTCDATE()) THEN 1 ELSE 0 END Busy,", " ISNULL(h.FatoraBusy, 0) Busy,") & " ISNULL(h.QaidID, 0) QaidID, h.DocumentDate, h.SaveDate, h.SaveTime, ISNULL(h.SaveUser, 0) UserNo, (SELECT COUNT(*) FROM dbo.TblQaid q WHERE q.QaidID = h.QaidID AND h.QaidID > 0 AND ISNULL(q.Del, 0) = 0) Legs, ISNULL(h.TreeID, 0) MaxAccount, (SELECT COUNT(*) FROM dbo.TblFatoraHaraka l0 WHERE l0.FatoraID = h.FatoraID AND l0.DocumentType = h.DocumentType) MoveLines, ISNULL((SELECT MAX(l.ItemID) FROM dbo.TblFatoraHaraka l WHERE l.FatoraID = h.FatoraID AND l.DocumentType = h.DocumentType), 0) MaxItem FROM dbo.TblFatora h LEFT JOIN dbo.TblSheet s ON s.SheetID = h.DocumentType WHERE h.IDNumber = @k"
                Case "E"
                    ' MaxAccount is the larger of the two tree ids on the receipt, and QaidID 0
                    ' yields zero legs.
                    sql = "SELECT h.EsalID Id, h.DocumentType Sheet, ISNULL(s.DocumentType, 0) Kind, ISNULL(h.Del, 0) Del, ISNULL(h.DocumentWait, 0) Wait, 0 Busy, ISNULL(h.QaidID, 0) QaidID, h.DocumentDate, h.SaveDate, h.SaveTime, ISNULL(h.SaveUser, 0) UserNo, (SELECT COUNT(*) FROM dbo.TblQaid q WHERE q.QaidID = h.QaidID AND h.QaidID > 0 AND ISNULL(q.Del, 0) = 0) Legs, CASE WHEN ISNULL(h.TreeID_ma, 0) > ISNULL(h.TreeID_da, 0) THEN ISNULL(h.TreeID_ma, 0) ELSE ISNULL(h.TreeID_da, 0) END MaxAccount, 0 MaxItem, 0 MoveLines FROM dbo.TblEsal h LEFT JOIN dbo.TblSheet s ON s.SheetID = h.DocumentType WHERE h.IDNumber = @k"
                Case Else
                    ' Legs counts the undeleted journal rows, and MaxAccount is their highest
                    ' TreeID.
                    sql = "SELECT h.DocumentID Id, h.DocumentType Sheet, ISNULL(s.DocumentType, 0) Kind, ISNULL(h.Del, 0) Del, ISNULL(h.DocumentWait, 0) Wait, 0 Busy, 0 QaidID, h.DocumentDate, h.SaveDate, h.SaveTime, ISNULL(h.SaveUser, 0) UserNo, (SELECT COUNT(*) FROM dbo.TblQaid q WHERE q.QaidID = h.QaidID AND ISNULL(q.Del, 0) = 0) Legs, ISNULL((SELECT MAX(q.TreeID) FROM dbo.TblQaid q WHERE q.QaidID = h.QaidID AND ISNULL(q.Del, 0) = 0), 0) MaxAccount, 0 MaxItem, 0 MoveLines FROM dbo.TblQaidNo h LEFT JOIN dbo.TblSheet s ON s.SheetID = h.DocumentType WHERE h.QaidID = @k"
            End Select
            Dim dt As DataTable = Table(sql, "@k", row.KeyId)
            Dim h As New Header()
            If dt.Rows.Count = 0 Then Return h
            Dim r As DataRow = dt.Rows(0)
            h.Exists = True : h.Id = VelratoBranchOutboxReader.Lng(r("Id")) : h.Sheet = VelratoBranchOutboxReader.Lng(r("Sheet")) : h.Kind = CInt(VelratoBranchOutboxReader.Lng(r("Kind"))) : h.Deleted = VelratoBranchOutboxReader.Lng(r("Del")) <> 0 : h.Waiting = VelratoBranchOutboxReader.Lng(r("Wait")) <> 0 : h.Busy = VelratoBranchOutboxReader.Lng(r("Busy")) <> 0
            h.QaidId = VelratoBranchOutboxReader.Lng(r("QaidID")) : h.Legs = CInt(VelratoBranchOutboxReader.Lng(r("Legs"))) : h.MoveLines = CInt(VelratoBranchOutboxReader.Lng(r("MoveLines")))
            h.UserNo = VelratoBranchOutboxReader.Lng(r("UserNo")) : h.MaxAccount = VelratoBranchOutboxReader.Lng(r("MaxAccount")) : h.MaxItem = VelratoBranchOutboxReader.Lng(r("MaxItem"))
            ' The save date falls back to DocumentDate and then to today. The save time falls back
            ' to noon when it is NULL or not a TimeSpan.
            Dim d As DateTime = If(IsDBNull(r("SaveDate")), If(IsDBNull(r("DocumentDate")), Date.Today, CDate(r("DocumentDate"))), CDate(r("SaveDate")))
            Dim tm As TimeSpan = If(IsDBNull(r("SaveTime")) OrElse Not TypeOf r("SaveTime") Is TimeSpan, TimeSpan.FromHours(12), CType(r("SaveTime"), TimeSpan))
            ' DocDate falls back to the fallback date d when DocumentDate is NULL.
            h.Saved = d.Date.Add(tm) : h.DocDate = If(IsDBNull(r("DocumentDate")), d.Date, CDate(r("DocumentDate")).Date)
            Return h
        End Function

    End Class

End Class
