Partial Public NotInheritable Class SilaOfflineDeskController

    ''' <summary>
    ''' A cash or card settlement needs a delivered amount above zero, and what stays in the drawer
    ''' may be zero but not negative (the rules the settlement payload is validated by).
    ''' </summary>
    Private Sub CheckSettlement(doc As SilaDeskDocument, check As SilaDeskCheck)
        If doc.Amount <= 0D Then check.Refusals.Add(DeliveredLine)
        If doc.Remaining < 0D Then check.Refusals.Add(RemainingLine)
    End Sub
    ''' <summary>Shift modes are offered only to a shift employee.</summary>
    Private Function ShiftUser() As Boolean
        Return _snapshot IsNot Nothing AndAlso _snapshot.User.IsShiftEmployee
    End Function

    ''' <summary>The lines a count really counted; NotCounted placeholders are left out.</summary>
    Private Shared Function CountedLines(doc As SilaDeskDocument) As Integer
        Return doc.Lines.Where(Function(l) Not l.NotCounted).Count()
    End Function

    ''' <summary>The stocked goods of the count's store that no counted line covers yet.</summary>
    Private Function CountRemaining(doc As SilaDeskDocument) As Integer
        Dim counted As New HashSet(Of Integer)(doc.Lines.Where(Function(l) Not l.NotCounted).Select(Function(l) l.Item.Id))
        Return CountStoreItems(doc).Where(Function(i) Not counted.Contains(i.Id)).Count()
    End Function

    ''' <summary>The captured stock of an item in a store that no dated batch holds.</summary>
    Private Function CountUndatedBucket(itemId As Integer, storeId As Integer) As Decimal
        Dim total As Decimal = 0D
        _snapshot.Stock.TryGetValue(VelratoOfflineSnapshot.StockKey(itemId, storeId), total)
        Return total - _snapshot.ExpiryDates(itemId, storeId).Sum(Function(d) d.Value)
    End Function

    ''' <summary>
    ''' Adds one count line for an item and expiry. Services, goods the store does not hold and
    ''' items the company has not received yet are refused; an item and date already counted
    ''' returns its line so its quantity is typed again, and a placeholder is taken over.
    ''' </summary>
    Private Function AddCountItemCore(doc As SilaDeskDocument, book As SilaSnapBook, item As SilaSnapItem, unit As SilaSnapUnit,
                                      barcode As String, expiry As Date?, notCounted As Boolean) As SilaDeskAddResult
        Dim result As New SilaDeskAddResult()
        If item.IsService Then result.Message = CountServiceLine : Return result
        If PendingItemOf(item) IsNot Nothing Then result.Message = CountNewItemLine : Return result
        If doc.StoreId > 0 AndAlso Not _snapshot.Stock.ContainsKey(VelratoOfflineSnapshot.StockKey(item.Id, doc.StoreId)) Then
            result.Message = CountNotInStoreLine : Return result
        End If
        If book IsNot Nothing AndAlso Not _snapshot.ItemAllowedInBook(book, item.Id) Then result.Message = ItemOutsideBookLine : Return result
        Dim day As Date? = If(expiry.HasValue, expiry.Value.Date, CType(Nothing, Date?))
        Dim existing = doc.Lines.FirstOrDefault(Function(l) l.Item.Id = item.Id AndAlso Nullable.Equals(l.Expiry, day))
        If existing IsNot Nothing AndAlso Not existing.NotCounted Then
            result.Line = existing : result.Message = CountAgainLine : Return result
        End If
        If existing IsNot Nothing Then doc.Lines.Remove(existing)
        Dim line = NewCountLine(doc, item, unit, day, notCounted)
        If Not String.IsNullOrEmpty(barcode) Then line.Barcode = barcode
        doc.Lines.Add(line)
        result.Added = True : result.Line = line
        Return result
    End Function

    ''' <summary>
    ''' Whether this user's shift is open here: the latest live shift entry of this device
    ''' decides, and without one the shift the snapshot carried. A shift opened offline is known
    ''' by the ref of its open.
    ''' </summary>
    Private Function ShiftIsOpen(ByRef shiftId As Long, ByRef openRef As String) As Boolean
        shiftId = 0 : openRef = String.Empty
        Dim store = AcquireStore()
        Try
            Dim last As SilaOfflineStateInfo = Nothing
            If store IsNot Nothing Then
                For Each info In store.ListStates()
                    If Not info.Voided AndAlso IsShiftKind(info.Kind) AndAlso info.UserNo = CInt(_userNo) AndAlso
                       (last Is Nothing OrElse info.Seq > last.Seq) Then last = info
                Next
            End If
            If last IsNot Nothing Then
                If last.Kind <> "shift.open" Then Return False
                openRef = last.Ref
                Return True
            End If
            If _snapshot.OpenShift Is Nothing Then Return False
            shiftId = _snapshot.OpenShift.ShiftId
            Return True
        Finally
            ReleaseSoon()
        End Try
    End Function

    ''' <summary>A shift opens only when none is open and closes only an open one; the amounts may
    ''' be zero but not negative.</summary>
    Private Sub CheckShift(doc As SilaDeskDocument, check As SilaDeskCheck)
        Dim shiftId As Long, openRef As String = Nothing
        Dim isOpen = ShiftIsOpen(shiftId, openRef)
        If doc.Mode = SilaDeskMode.ShiftOpen Then
            If isOpen Then check.Refusals.Add(ShiftAlreadyOpenLine)
            If doc.Amount < 0D OrElse doc.Remaining < 0D Then check.Refusals.Add(ShiftOpeningLine)
        Else
            If Not isOpen Then check.Refusals.Add(ShiftNoneOpenLine)
            If doc.Amount < 0D OrElse doc.Remaining < 0D Then check.Refusals.Add(ShiftCountedLine)
        End If
    End Sub

    ''' <summary>
    ''' The shift body: an open carries the opening cash and bank (Amount and Remaining); a close
    ''' names the open shift and counts the user's cash box, and the card box when there is one.
    ''' </summary>
    Private Function BuildShiftBody(doc As SilaDeskDocument, ref As String, capturedUtc As Date, localDate As String) As String
        Dim amount = Function(v As Decimal) v.ToString("0.000", Globalization.CultureInfo.InvariantCulture)
        If doc.Mode = SilaDeskMode.ShiftOpen Then
            Return SilaOfflinePayloads.BuildShiftOpen(New SilaOfflineShiftOpenCapture With {
                .OpeningCash = amount(doc.Amount), .OpeningBank = If(doc.Remaining > 0D, amount(doc.Remaining), String.Empty),
                .Note = doc.Note, .Ref = ref, .Device = _device, .CapturedUtc = capturedUtc, .LocalDate = localDate})
        End If
        Dim close As New SilaOfflineShiftCloseCapture With {.Note = doc.Note, .Ref = ref, .Device = _device, .CapturedUtc = capturedUtc, .LocalDate = localDate}
        ShiftIsOpen(close.ShiftId, close.OpenRef)
        close.Accounts.Add(New SilaOfflineShiftCount With {.Type = "cash", .AccountId = _snapshot.User.CashBoxId, .Counted = amount(doc.Amount)})
        If _snapshot.User.CardBoxId > 0 Then
            close.Accounts.Add(New SilaOfflineShiftCount With {.Type = "bank", .AccountId = _snapshot.User.CardBoxId, .Counted = amount(doc.Remaining)})
        End If
        Return SilaOfflinePayloads.BuildShiftClose(close)
    End Function
End Class
