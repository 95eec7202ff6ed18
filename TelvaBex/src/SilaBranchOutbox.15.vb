' Turns payroll runs and fixed-asset movements into outbox payloads. Each Process method loads its
' source row, and for journal-linked records a count of live journal legs, and fills a Header from
' it. It then marks the row Gone, holds it with Stay and a reason, throws NotReadyException while
' the journal is incomplete, or builds a model. The model is captured by a canonical builder
' lambda, which is run once with placeholder reference, device and FixedStamp to hash the content.
' The lambda and that hash then go to SealOrReplace.
Imports System.Text

Partial Public NotInheritable Class SilaBranchOutbox
    Partial Private NotInheritable Class Builder

        ''' <summary>
        ''' Only runs that exist, are not deleted or cancelled, and have status Posted get past the
        ''' header checks.
        ''' </summary>
        Private Sub ProcessPayroll(ByVal row As Row)
            '──────────────── The run, its journal, its lines, its components ───────────────
            Dim runs As DataTable = Table("SELECT r.*, (SELECT COUNT(*) FROM dbo.TblQaid q WHERE q.QaidID = r.QaidID AND ISNULL(r.QaidID,0) > 0 AND ISNULL(q.Del,0) = 0) Legs FROM dbo.TblPayrollRun r WHERE r.PayrollRunID = @k", "@k", row.KeyId)
            Dim head As New Header : Dim g As DataRow = Nothing
            If runs.Rows.Count > 0 Then
                g = runs.Rows(0)
                head.Exists = True : head.Id = row.KeyId : Dim runStatus As String = Convert.ToString(g("RunStatus"), Inv).Trim()
                ' A Cancelled status counts as deleted even when Del is zero.
                head.Deleted = VelratoBranchOutboxReader.Lng(g("Del")) <> 0 OrElse String.Equals(runStatus, "Cancelled", StringComparison.OrdinalIgnoreCase)
                ' Any status other than Posted, blank included, leaves the run waiting.
                head.Waiting = Not String.Equals(runStatus, "Posted", StringComparison.OrdinalIgnoreCase) : head.QaidId = VelratoBranchOutboxReader.Lng(g("QaidID")) : head.Legs = CInt(VelratoBranchOutboxReader.Lng(g("Legs")))
                ' PostedUser is preferred, with negatives clamped to zero; zero then falls back to
                ' SaveUser.
                head.UserNo = Math.Max(VelratoBranchOutboxReader.Lng(ValueOf(g, "PostedUser")), 0L)
                If head.UserNo = 0 Then head.UserNo = VelratoBranchOutboxReader.Lng(ValueOf(g, "SaveUser"))
                head.DocDate = If(IsDBNull(g("PeriodEnd")), Date.Today, CDate(g("PeriodEnd")).Date)
                ' Saved falls back to DocDate when the PostedDate column is absent or null, and
                ' Saved is what becomes the payload's document date.
                Dim p As Object = ValueOf(g, "PostedDate") : head.Saved = If(p Is Nothing OrElse IsDBNull(p), head.DocDate, CDate(p).Date)
            End If
            If Not head.Exists OrElse head.Deleted OrElse head.Waiting Then Gone(row, head) : Return
            ' A posted run whose journal is not linked yet, or has no live legs, is reported as
            ' not ready rather than gone.
            If head.QaidId <= 0 OrElse head.Legs = 0 Then Throw New NotReadyException
            Dim nos As DataTable = Table("SELECT DocumentType Sheet, ISNULL(DocumentNo, N'') DocumentNo FROM dbo.TblQaidNo WHERE QaidID = @q", "@q", head.QaidId)
            If nos.Rows.Count = 0 Then Throw New NotReadyException
            Dim lines As DataTable = Table("SELECT * FROM dbo.TblPayrollLine WHERE PayrollRunID = @k AND ISNULL(Del,0) <> 1 ORDER BY PayrollLineID", "@k", row.KeyId)
            Dim components As DataTable = Table("SELECT * FROM dbo.TblPayrollComponent WHERE PayrollRunID = @k AND ISNULL(Del,0) <> 1 ORDER BY PayrollLineID, PayrollComponentID", "@k", row.KeyId)
            Dim entries As DataTable = Table("SELECT TreeID, ISNULL(TreeCostID,0) TreeCostID, ISNULL(ma,0) ma, ISNULL(da,0) da FROM dbo.TblQaid WHERE QaidID = @q AND ISNULL(Del,0) = 0 ORDER BY IDNumber", "@q", head.QaidId)
            ' An empty line set is likewise not ready; all four queries have already run by this
            ' point.
            If lines.Rows.Count = 0 Then Throw New NotReadyException
            ' A negative _treeMark turns the check off. Otherwise the highest TreeID among lines,
            ' component debit and credit trees, and journal entries is compared to it. With a mark
            ' of 500 and one component crediting tree 512, the run is held with ReasonNewCard.
            If _treeMark >= 0 Then
                Dim high As Long = 0
                For Each r As DataRow In lines.Rows
                    high = Math.Max(high, VelratoBranchOutboxReader.Lng(r("TreeID")))
                Next
                For Each r As DataRow In components.Rows
                    high = Math.Max(high, Math.Max(VelratoBranchOutboxReader.Lng(r("DebitTreeID")), VelratoBranchOutboxReader.Lng(r("CreditTreeID"))))
                Next
                For Each r As DataRow In entries.Rows
                    high = Math.Max(high, VelratoBranchOutboxReader.Lng(r("TreeID")))
                Next
                If high > _treeMark Then Stay(row, ReasonNewCard) : Return
            End If
            ' With no TblTreeStatic row, ExpenseAccountId becomes zero.
            Dim settings As DataTable = Table("SELECT TOP(1) ISNULL(TreeID_Moratabat, 0) E FROM dbo.TblTreeStatic")
            ' g is set here, because a missing run already returned through Gone.
            Dim model As New SilaBranchPayrollModel With {
                .SheetId = VelratoBranchOutboxReader.Lng(nos.Rows(0)("Sheet")), .PeriodStart = CDate(g("PeriodStart")).Date, .PeriodEnd = CDate(g("PeriodEnd")).Date,
                .PayrollGroup = Convert.ToString(ValueOf(g, "PayrollGroup"), Inv), .SourceMode = Convert.ToString(ValueOf(g, "SourceMode"), Inv), .Note = Convert.ToString(ValueOf(g, "RunNote"), Inv),
                .RunNo = Convert.ToString(ValueOf(g, "RunNo"), Inv).Trim(), .ExpenseAccountId = If(settings.Rows.Count = 0, 0L, VelratoBranchOutboxReader.Lng(settings.Rows(0)("E"))),
                .Lines = lines, .Components = components, .Journal = entries}
            Dim docDate As String = head.Saved.ToString("yyyy-MM-dd", Inv)
            Dim docNo As String = Convert.ToString(nos.Rows(0)("DocumentNo"), Inv).Trim()
            ' Only reference, device and stamp vary between calls. The model, docDate and docNo
            ' are captured, so every invocation renders the same content.
            Dim canonical As Func(Of String, String, Date, String) =
                Function(ref As String, device As String, stamp As Date) VelratoBranchOutboxReader.Finish(SilaBranchOwnedPayloads.BuildPayroll(model, ref, device, stamp, docDate), "R", docNo, True, 0)
            ' Fixed placeholders keep the hash dependent on content alone, so an unchanged run
            ' hashes identically each time it is processed.
            Dim unsealed As String = canonical.Invoke("0-00", "00", FixedStamp)
            Dim hash As String = VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(unsealed)))
            ' Clamps the user number into Integer range: 3,000,000,000 becomes Integer.MaxValue
            ' and negatives become zero.
            Dim userNo As Integer = CInt(Math.Max(0L, Math.Min(Integer.MaxValue, head.UserNo)))
            SealOrReplace(row, PayrollRunKind, canonical, userNo, docDate, hash, head)
        End Sub

        ''' <summary>
        ''' Movements have no status gate; only a missing or deleted row is treated as gone.
        ''' </summary>
        Private Sub ProcessMovement(ByVal row As Row)
            Dim g As DataTable = Table("SELECT m.*, (SELECT COUNT(*) FROM dbo.TblQaid q WHERE q.QaidID = m.QaidID AND ISNULL(m.QaidID,0) > 0 AND ISNULL(q.Del,0) = 0) Legs FROM dbo.TblFixedAssetMovement m WHERE m.MovementID = @k", "@k", row.KeyId)
            Dim head As New Header : Dim d As DataRow = Nothing
            If g.Rows.Count > 0 Then
                d = g.Rows(0)
                head.Exists = True : head.Id = row.KeyId : head.Deleted = VelratoBranchOutboxReader.Lng(d("Del")) <> 0 : head.QaidId = VelratoBranchOutboxReader.Lng(d("QaidID")) : head.Legs = CInt(VelratoBranchOutboxReader.Lng(d("Legs")))
                head.UserNo = VelratoBranchOutboxReader.Lng(ValueOf(d, "SaveUser"))
                head.DocDate = If(IsDBNull(d("MovementDate")), Date.Today, CDate(d("MovementDate")).Date)
                Dim s As Object = ValueOf(d, "SaveDate") : head.Saved = If(s Is Nothing OrElse IsDBNull(s), head.DocDate, CDate(s).Date)
            End If
            If Not head.Exists OrElse head.Deleted Then Gone(row, head) : Return
            Dim movementType As String = Convert.ToString(d("MovementType"), Inv).Trim()
            ' Only the exact, case-sensitive type DirectSale is a sale; every other type follows
            ' the non-sale branch.
            Dim sale As Boolean = String.Equals(movementType, "DirectSale", StringComparison.Ordinal)
            Dim fixedAssetId As Long = VelratoBranchOutboxReader.Lng(d("FixedAssetID"))
            Dim asset As DataTable = Table("SELECT TOP(1) * FROM dbo.TblFixedAsset WHERE FixedAssetID = @a", "@a", fixedAssetId)
            ' A movement whose asset card is missing is held with ReasonKind.
            If asset.Rows.Count = 0 Then Stay(row, ReasonKind) : Return
            Dim model As New SilaBranchAssetModel With {
                .AssetId = fixedAssetId, .MovementType = movementType, .MovementDate = head.DocDate, .CostAmount = VelratoBranchOutboxReader.Dec(d("CostAmount")), .AccumDepRelease = VelratoBranchOutboxReader.Dec(d("AccumDepRelease")),
                .BookValue = VelratoBranchOutboxReader.Dec(d("BookValueAmount")), .Proceeds = VelratoBranchOutboxReader.Dec(d("ProceedsAmount")), .Quantity = VelratoBranchOutboxReader.Dec(d("Quantity")), .StoreId = VelratoBranchOutboxReader.Lng(d("StoreID")),
                .ItemId = VelratoBranchOutboxReader.Lng(d("ItemID")), .UnitId = VelratoBranchOutboxReader.Lng(d("UnitID")), .CostCenterId = VelratoBranchOutboxReader.Lng(d("TreeCostID")), .IsPosted = VelratoBranchOutboxReader.Lng(ValueOf(d, "IsPosted")) <> 0, .Note = Convert.ToString(ValueOf(d, "MovementNote"), Inv)}
            Dim config As DataRow = asset.Rows(0)
            model.AssetTreeId = VelratoBranchOutboxReader.Lng(ValueOf(config, "AssetTreeID")) : model.AccumTreeId = VelratoBranchOutboxReader.Lng(ValueOf(config, "AccumDepTreeID")) : model.GainTreeId = VelratoBranchOutboxReader.Lng(ValueOf(config, "GainTreeID")) : model.LossTreeId = VelratoBranchOutboxReader.Lng(ValueOf(config, "LossTreeID"))
            model.AssetCostCenterId = VelratoBranchOutboxReader.Lng(ValueOf(config, "TreeCostID"))
            ' The figures query takes the movement id as @before and is expected to return one
            ' row, which is read without a count check.
            Dim figures As DataTable = Table(AssetFiguresSql, "@a", fixedAssetId, "@before", row.KeyId)
            Dim capitalized As Decimal = VelratoBranchOutboxReader.Dec(figures.Rows(0)("Capitalized")), disposed As Decimal = VelratoBranchOutboxReader.Dec(figures.Rows(0)("Disposed")), released As Decimal = VelratoBranchOutboxReader.Dec(figures.Rows(0)("Released")), depreciated As Decimal = VelratoBranchOutboxReader.Dec(figures.Rows(0)("Dep"))
            ' Example: capitalized 10000, disposed 2000, depreciated 3000, released 3500 gives
            ' cost 8000. Accumulated clamps from -500 to 0, leaving book value 8000.
            model.BeforeCost = capitalized - disposed : model.BeforeAccumulated = Math.Max(depreciated - released, 0D) : model.BeforeBookValue = model.BeforeCost - model.BeforeAccumulated
            Dim docNo As String = ""
            ' A sale needs a complete journal, while a non-sale movement must carry neither a
            ' QaidID nor a FatoraID.
            If sale Then
                If head.QaidId <= 0 OrElse head.Legs = 0 Then Throw New NotReadyException
                Dim nos As DataTable = Table("SELECT DocumentType Sheet, ISNULL(DocumentNo, N'') DocumentNo FROM dbo.TblQaidNo WHERE QaidID = @q", "@q", head.QaidId)
                If nos.Rows.Count = 0 Then Throw New NotReadyException
                model.SheetId = VelratoBranchOutboxReader.Lng(nos.Rows(0)("Sheet")) : docNo = Convert.ToString(nos.Rows(0)("DocumentNo"), Inv).Trim()
                model.Journal = Table("SELECT TreeID, ISNULL(TreeCostID,0) TreeCostID, ISNULL(ma,0) ma, ISNULL(da,0) da, ISNULL(Note, N'') Note FROM dbo.TblQaid WHERE QaidID = @q AND ISNULL(Del,0) = 0 ORDER BY IDNumber", "@q", head.QaidId)
                ' The first journal line's note replaces the movement note.
                If model.Journal.Rows.Count > 0 Then model.Note = Convert.ToString(model.Journal.Rows(0)("Note"), Inv)
                ' Positive proceeds take the first journal line's tree. Otherwise, or with an
                ' empty journal, the asset's own tree is used.
                model.ProceedsTreeId = If(model.Proceeds > 0 AndAlso model.Journal.Rows.Count > 0, VelratoBranchOutboxReader.Lng(model.Journal.Rows(0)("TreeID")), model.AssetTreeId)
                ' For sales the tree mark is checked against journal trees only.
                If _treeMark >= 0 AndAlso model.Journal.Rows.Cast(Of DataRow)().Any(Function(x) VelratoBranchOutboxReader.Lng(x("TreeID")) > _treeMark) Then Stay(row, ReasonNewCard) : Return
            Else
                If VelratoBranchOutboxReader.Lng(d("QaidID")) <> 0 OrElse VelratoBranchOutboxReader.Lng(ValueOf(d, "FatoraID")) <> 0 Then Stay(row, ReasonKind) : Return
                ' Non-sale movements are held when their item is newer than the item mark; a
                ' negative mark disables this check.
                If _itemMark >= 0 AndAlso model.ItemId > _itemMark Then Stay(row, ReasonNewCard) : Return
            End If
            Dim kind As String = If(sale, AssetSaleKind, AssetMovementKind) : Dim docDate As String = head.Saved.ToString("yyyy-MM-dd", Inv)
            ' For non-sale movements docNo stays empty.
            Dim canonical As Func(Of String, String, Date, String) = Function(ref As String, device As String, stamp As Date) VelratoBranchOutboxReader.Finish(SilaBranchOwnedPayloads.BuildAsset(model, sale, ref, device, stamp, docDate), "V", docNo, False, 0)
            Dim unsealed As String = canonical.Invoke("0-00", "00", FixedStamp)
            Dim hash As String = VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(unsealed))) : Dim userNo As Integer = CInt(Math.Max(0L, Math.Min(Integer.MaxValue, head.UserNo)))
            SealOrReplace(row, kind, canonical, userNo, docDate, hash, head)
        End Sub

        ''' <summary>
        ''' Returns DBNull for a null row or a missing column, so optional columns read as absent
        ''' instead of throwing.
        ''' </summary>
        Private Shared Function ValueOf(ByVal r As DataRow, ByVal column As String) As Object
            Return If(r Is Nothing OrElse Not r.Table.Columns.Contains(column), DBNull.Value, r(column))
        End Function
    End Class
End Class
