' Keeps a per-item display order for lab services in TblLabServiceOrder, where rows are
' soft-deleted through Del. OrderExpression and GroupOrderExpression build SQL fragments that
' other queries sort by; items with no active order or group get Integer.MaxValue, so they sort
' last. SetOrder sets or clears one item's number, while SaveOrder moves a block of items together
' and renumbers every active row in steps of 10. Reorder computes a drag-and-drop move in memory
' only. Both writers run inside a serializable transaction and require the current user plus
' either laboratory-configuration permission or Document permission on the given eiadaNo.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class LabServiceOrderService
    ''' <summary>
    ''' Equals the 2147483647 fallback in the SQL fragments below, so code comparing read values
    ''' against it agrees with SQL sorting.
    ''' </summary>
    Public Const Unordered As Integer = Integer.MaxValue
    Public Const OrderSql As String = "ISNULL((SELECT o.DisplayOrder FROM dbo.TblLabServiceOrder o WHERE o.ItemID={0} AND o.Del=0),2147483647)"
    Public Const GroupOrderSql As String = "ISNULL((SELECT g.DisplayOrder FROM dbo.TblLabServiceReportGroup m JOIN dbo.TblLabReportGroup g ON g.IDNumber=m.GroupID AND g.Del=0 WHERE m.ItemID={0}),2147483647)"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' itemColumn is spliced verbatim into the SQL text, so it must be a column reference of the
    ''' outer query, not a value.
    ''' </summary>
    Public Shared Function OrderExpression(itemColumn As String) As String
        Return String.Format(CultureInfo.InvariantCulture, OrderSql, itemColumn)
    End Function

    ''' <summary>
    ''' Sorts by the display order of the item's non-deleted report group. An item with no group
    ''' mapping, or whose group is deleted, gets the unordered value.
    ''' </summary>
    Public Shared Function GroupOrderExpression(itemColumn As String) As String
        Return String.Format(CultureInfo.InvariantCulture, GroupOrderSql, itemColumn)
    End Function

    ''' <summary>
    ''' Upper bound for an order number typed by a user. Values of 0 or less mean "clear the order"
    ''' in SetOrder.
    ''' </summary>
    Public Const MaxTypedOrder As Integer = 99999

    Public Shared Function SortExpression(itemColumn As String) As String
        Return OrderExpression(itemColumn)
    End Function

    ''' <summary>
    ''' A non-positive itemId is ignored silently.
    ''' </summary>
    Public Shared Sub SetOrder(cs As String, itemId As Long, displayOrder As Integer, user As Long, Optional eiadaNo As Long = 0)
        If itemId <= 0 Then Return
        If user <> MedicalClinicalSql.UserNo() Then
            Throw New UnauthorizedAccessException("ترتيب التحاليل يتطلب المستخدم الحالي.")
        End If
        If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
            ' Without laboratory-configuration permission, a positive eiadaNo with Document
            ' permission is the only way through.
            If eiadaNo <= 0 OrElse Not MedicalServicePermissions.IsAllowed("Document", user, eiadaNo) Then
                Throw New UnauthorizedAccessException("ترتيب التحاليل يتطلب صلاحية إعداد المختبر أو إدخال نتائجه.")
            End If
        End If
        If displayOrder > MaxTypedOrder Then
            Throw New ArgumentOutOfRangeException(NameOf(displayOrder), "رقم الترتيب من 1 إلى 99999.")
        End If
        Using connection As New SqlConnection(cs)
            connection.Open()
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                ' A displayOrder of 0 or less soft-deletes the active row. Otherwise the statement
                ' revives or updates an existing row (deleted or not) and inserts only when none
                ' exists. The UPDATE is limited to rows whose order or Del actually changes, so an
                ' unchanged value leaves the edit stamps alone.
                Dim sql = If(displayOrder <= 0,
                    "UPDATE dbo.TblLabServiceOrder SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE()) WHERE ItemID=@item AND Del=0",
                    "IF EXISTS(SELECT 1 FROM dbo.TblLabServiceOrder WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@item) UPDATE dbo.TblLabServiceOrder SET DisplayOrder=@sort,Del=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE ItemID=@item AND (DisplayOrder<>@sort OR Del<>0); ELSE INSERT dbo.TblLabServiceOrder(ItemID,DisplayOrder,SaveUser,SaveDate,SaveTime) VALUES(@item,@sort,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()))")
                Using command As New SqlCommand(sql, connection, tx)
                    command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                    ' Negative values clamp to 0. On the delete path @sort is unused.
                    command.Parameters.Add("@sort", SqlDbType.Int).Value = Math.Max(displayOrder, 0)
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                    command.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns only active rows, keyed by ItemID. Items absent from the dictionary are unordered.
    ''' </summary>
    Public Shared Function ReadOrder(cs As String) As Dictionary(Of Long, Integer)
        Dim order As New Dictionary(Of Long, Integer)()
        Using connection As New SqlConnection(cs),
            command As New SqlCommand("SELECT ItemID,DisplayOrder FROM dbo.TblLabServiceOrder WHERE Del=0 ORDER BY DisplayOrder,ItemID", connection)
            connection.Open()
            Using reader = command.ExecuteReader()
                While reader.Read()
                    order(reader.GetInt64(0)) = reader.GetInt32(1)
                End While
            End Using
        End Using
        Return order
    End Function

    Public Shared Sub SaveOrder(cs As String, itemIds As IList(Of Long), user As Long, Optional eiadaNo As Long = 0)
        If itemIds Is Nothing OrElse itemIds.Count = 0 Then Return
        If user <> MedicalClinicalSql.UserNo() Then
            Throw New UnauthorizedAccessException("ترتيب التحاليل يتطلب المستخدم الحالي.")
        End If
        If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
            If eiadaNo <= 0 OrElse Not MedicalServicePermissions.IsAllowed("Document", user, eiadaNo) Then
                Throw New UnauthorizedAccessException("ترتيب التحاليل يتطلب صلاحية إعداد المختبر أو إدخال نتائجه.")
            End If
        End If
        ' Non-positive ids are dropped, and duplicates keep their first position. If nothing
        ' remains, no transaction is opened.
        Dim selected = itemIds.Where(Function(id) id > 0).Distinct().ToList()
        If selected.Count = 0 Then Return
        Using connection As New SqlConnection(cs)
            connection.Open()
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim current As New List(Of Long)()
                ' UPDLOCK,HOLDLOCK under Serializable keeps the active set stable until the
                ' renumbering below commits.
                Using command As New SqlCommand("SELECT ItemID FROM dbo.TblLabServiceOrder WITH(UPDLOCK,HOLDLOCK) WHERE Del=0 ORDER BY DisplayOrder,ItemID", connection, tx)
                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            current.Add(reader.GetInt64(0))
                        End While
                    End Using
                End Using
                ' The selected items are pulled out and reinserted as one block where the first of
                ' them stood. For example, current [A,B,C,D,E] with selected [D,B] gives
                ' firstSelected 1, merged [A,C,E] and target 1, so the result is [A,D,B,C,E]. If
                ' none are already ordered, firstSelected is -1 and the block is appended at the
                ' end.
                Dim firstSelected = current.FindIndex(Function(id) selected.Contains(id))
                Dim merged = current.Where(Function(id) Not selected.Contains(id)).ToList()
                Dim target = If(firstSelected < 0, merged.Count, firstSelected - current.Take(firstSelected).Count(Function(id) selected.Contains(id)))
                merged.InsertRange(Math.Min(target, merged.Count), selected)
                Using command As New SqlCommand("IF EXISTS(SELECT 1 FROM dbo.TblLabServiceOrder WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@item) UPDATE dbo.TblLabServiceOrder SET DisplayOrder=@sort,Del=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE ItemID=@item AND (DisplayOrder<>@sort OR Del<>0); ELSE INSERT dbo.TblLabServiceOrder(ItemID,DisplayOrder,SaveUser,SaveDate,SaveTime) VALUES(@item,@sort,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()))", connection, tx)
                    Dim itemParameter = command.Parameters.Add("@item", SqlDbType.BigInt)
                    Dim sortParameter = command.Parameters.Add("@sort", SqlDbType.Int)
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                    ' Every active item plus the selected ones is rewritten as 10, 20, 30, and so
                    ' on in merged order. One prepared command is reused by changing only the
                    ' parameter values.
                    For i = 0 To merged.Count - 1
                        itemParameter.Value = merged(i)
                        sortParameter.Value = (i + 1) * 10
                        command.ExecuteNonQuery()
                    Next
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Moves sourceItem next to targetItem on a de-duplicated copy. It lands after the target when
    ''' it started before it, otherwise before it. For example, [A,B,C,D] moving B onto D gives
    ''' [A,C,D,B], and moving D onto B gives [A,D,B,C]. An equal or missing source, or a missing
    ''' target, returns the distinct list in its original order.
    ''' </summary>
    Public Shared Function Reorder(current As IList(Of Long), sourceItem As Long, targetItem As Long) As List(Of Long)
        Dim items = current.Distinct().ToList()
        If sourceItem = targetItem OrElse Not items.Remove(sourceItem) Then Return items
        Dim targetIndex = items.IndexOf(targetItem)
        If targetIndex < 0 Then Return current.Distinct().ToList()
        If current.ToList().IndexOf(sourceItem) < current.ToList().IndexOf(targetItem) Then targetIndex += 1
        items.Insert(targetIndex, sourceItem)
        Return items
    End Function
End Class
