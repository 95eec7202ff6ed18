' Holds the data for a manufacturing entry captured offline (outputs, raws, the quantities linking
' them, expenses and demand links) along with the serial-number screening applied to them.
' VelratoOfflineSerials builds two queries over one shared join and filter. SnapshotSql lists,
' without locks, each serial with positive net stock for serial-tracked items. CheckLine re-reads
' given serials under update locks inside the caller's transaction and reports conflicts.
' ScreenKind decides from the document kind whether a line is screened at all, and TakesOut
' decides whether its serials must be in stock or must be absent.
Imports System.Globalization
Imports System.Text

Public NotInheritable Class VelratoOfflineManufacturingOutput
    Public LineId As String = String.Empty
    Public ItemId, UnitId As Integer
    Public Quantity As String = String.Empty
    Public StoreId As Integer
    Public Expiry As String = String.Empty
    Public OverheadPercent As String = String.Empty
    Public OverheadAmount As String = String.Empty
    Public EstimatedPrice As String = String.Empty
    Public Sort As Integer?
    Public Serials As List(Of String)
    Public ItemRef As String = String.Empty
    Public UnitLineId As String = String.Empty
End Class

Public NotInheritable Class VelratoOfflineManufacturingRaw
    Public LineId As String = String.Empty
    Public ItemId, UnitId As Integer
    Public Quantity As String = String.Empty
    Public StoreId As Integer
    Public Expiry As String = String.Empty
    Public OutputLineId As String = String.Empty
    Public Serials As List(Of String)
    Public Note As String = String.Empty
    Public ItemRef As String = String.Empty
    Public UnitLineId As String = String.Empty
End Class

''' <summary>
''' Ties a quantity to one output line and one raw line, each referenced by its LineId string rather
''' than by list position.
''' </summary>
Public NotInheritable Class VelratoOfflineManufacturingContribution
    Public OutputLineId As String = String.Empty
    Public RawLineId As String = String.Empty
    Public Quantity As String = String.Empty
End Class

Public NotInheritable Class VelratoOfflineManufacturingExpense
    Public AccountId As Long
    Public CurrencyId As Integer
    Public Rate As String = String.Empty
    Public Amount As String = String.Empty
    Public Note As String = String.Empty
End Class

Public NotInheritable Class VelratoOfflineManufacturingDemand
    Public OutputLineId As String = String.Empty
    Public SourceRef As String = String.Empty
    Public SourceSheetId, SourceId, SourceLineId, SourceItemId As Long
    Public Quantity As String = String.Empty
End Class

''' <summary>
''' Root of one captured entry. Quantities, rates, amounts and the discount are held as strings, not
''' numeric types, and nothing here parses them.
''' </summary>
Public NotInheritable Class VelratoOfflineManufacturingCapture
    Public SheetId As Long
    Public CurrencyId As Integer
    Public Rate As String = String.Empty
    Public StoreId As Integer
    Public CostCenterId As Long
    Public Note As String = String.Empty
    Public AllocationMode As Integer
    Public Discount As String = String.Empty
    Public Relative, Approve As Boolean
    Public Outputs As New List(Of VelratoOfflineManufacturingOutput)
    Public Raws As New List(Of VelratoOfflineManufacturingRaw)
    Public Contributions As New List(Of VelratoOfflineManufacturingContribution)
    Public Expenses As New List(Of VelratoOfflineManufacturingExpense)
    Public DemandLinks As New List(Of VelratoOfflineManufacturingDemand)
    Public ExpenseReceipts As Integer
    Public [Ref] As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
End Class

Public NotInheritable Class VelratoOfflineSerials
    ''' <summary>
    ''' Longest trimmed serial SnapshotSql returns; longer serials are left out of the snapshot.
    ''' </summary>
    Public Const MaxLength As Integer = 200
    Public Const SnapshotCap As Integer = 200000
    Public Const UnavailableCode As String = "WEB_DESKTOP_SERIAL_UNAVAILABLE"
    Public Const InStockCode As String = "WEB_DESKTOP_SERIAL_IN_STOCK"
    Public Const NotSoldCode As String = "WEB_DESKTOP_SERIAL_NOT_SOLD"
    ''' <summary>
    ''' When set, Licensed returns this delegate's result instead of calling FormAccess.
    ''' </summary>
    Public Shared LicenseProbe As Func(Of Boolean)

    Public NotInheritable Class Conflict
        Public Serial As String = String.Empty
        Public Code As String = String.Empty
    End Class

    ''' <summary>
    ''' Shared FROM and WHERE for both queries. {LOCK} becomes a table hint on TblSerialNumber:
    ''' empty for the snapshot, UPDLOCK,HOLDLOCK for CheckLine. Rows are kept only when their sheet
    ''' type is outside the listed document types, the sheet does not stop lines, and the invoice is
    ''' not deleted.
    ''' </summary>
    Private Const RuleJoins As String = "FROM dbo.TblSerialNumber sn{LOCK} JOIN dbo.TblFatoraHaraka y ON sn.FatoraID=y.FatoraID AND sn.DocumentType=y.DocumentType AND sn.ItemIDNumber=y.IDNumber JOIN dbo.TblFatora z ON y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType JOIN dbo.TblSheet s ON y.DocumentType=s.SheetID WHERE s.DocumentType NOT IN(5,17,13,18) AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(z.Del,0)<>1 AND sn.SerialNumber IS NOT NULL "
    Private Const SerialText As String = "CONVERT(nvarchar(400),LTRIM(RTRIM(sn.SerialNumber)))"
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Null becomes empty, and surrounding whitespace is removed so input serials line up with the
    ''' LTRIM/RTRIM values the SQL produces.
    ''' </summary>
    Public Shared Function Clean(ByVal serial As String) As String
        Return If(serial, String.Empty).Trim()
    End Function

    Public Shared Function Licensed() As Boolean
        If LicenseProbe IsNot Nothing Then Return LicenseProbe()
        Try
            Return FormAccess("الأرقام التسلسلية", False)
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Nets each serial per item: Q is in minus out on non-waiting documents, and only minus out on
    ''' waiting ones. For example, bought 1 on a normal document and paid 1 on a waiting one sums to
    ''' 0, so the serial is dropped by HAVING. It also drops empty serials and serials over
    ''' MaxLength, and it keeps only items flagged as serial-tracked, not deleted and not hidden.
    ''' </summary>
    Public Shared Function SnapshotSql() As String
        Return "SELECT CONVERT(int,x.ItemID),x.S FROM (SELECT y.ItemID,CONVERT(nvarchar(400),LTRIM(RTRIM(sn.SerialNumber))) S," &
            "CASE WHEN ISNULL(z.DocumentWait,0)<>1 THEN ISNULL(sn.SerialKmiaShra,0)-ISNULL(sn.SerialKmiaPay,0) ELSE -ISNULL(sn.SerialKmiaPay,0) END Q " &
             RuleJoins.Replace("{LOCK}", "") & "AND EXISTS(SELECT 1 FROM dbo.TblItem i WHERE i.ItemID=y.ItemID AND ISNULL(i.ItemHasSerialNumber,0)=1 AND ISNULL(i.Del,0)=0 AND ISNULL(i.HideItem,0)=0)) x WHERE x.S<>N'' AND LEN(x.S)<=" &
            MaxLength.ToString(CultureInfo.InvariantCulture) & " GROUP BY x.ItemID,x.S HAVING SUM(x.Q)>0 ORDER BY x.ItemID,x.S; "
    End Function

    ''' <summary>
    ''' Returns one Conflict per offending input serial for an item, reading stock inside the given
    ''' transaction so the decision and the caller's later writes see the same rows.
    ''' </summary>
    Friend Shared Function CheckLine(ByVal c As Data.SqlClient.SqlConnection, ByVal tx As Data.SqlClient.SqlTransaction, ByVal kind As Integer, ByVal itemId As Integer, ByVal serials As IList(Of String)) As List(Of Conflict)
        Dim result As New List(Of Conflict)
        ' Null or empty input, or a kind ScreenKind rejects, yields no conflicts without touching
        ' the database.
        If serials Is Nothing OrElse serials.Count = 0 OrElse Not ScreenKind(kind) Then Return result
        Dim takesOut As Boolean = VelratoOfflineSerials.TakesOut(kind)
        ' Keyed case-insensitively; each value is {permanent, waiting-out, waiting-in} totals for
        ' one trimmed serial.
        Dim map As New Dictionary(Of String, Decimal())(StringComparer.OrdinalIgnoreCase)
        ' Sends 400 parameters per command to stay under SQL Server's parameter limit; names
        ' restart at @s0 in each batch.
        For i = 0 To serials.Count - 1 Step 400
            Using cmd As New Data.SqlClient.SqlCommand()
                cmd.Connection = c : cmd.Transaction = tx : cmd.CommandTimeout = 120
                cmd.Parameters.Add("@item", Data.SqlDbType.BigInt).Value = itemId
                Dim names As New StringBuilder()
                For j = i To Math.Min(serials.Count, i + 400) - 1
                    Dim nm As String = "@s" & (j - i).ToString(CultureInfo.InvariantCulture)
                    cmd.Parameters.Add(nm, Data.SqlDbType.NVarChar, 400).Value = Clean(serials(j))
                    If names.Length > 0 Then names.Append(",")
                    names.Append(nm)
                Next
                ' UPDLOCK,HOLDLOCK keep the matched serial rows and ranges locked until the
                ' transaction ends, so a concurrent check cannot pass on the same serials
                ' meanwhile.
                cmd.CommandText = "SELECT x.S,SUM(x.P),SUM(x.WO),SUM(x.WI) FROM (SELECT CONVERT(nvarchar(400),LTRIM(RTRIM(sn.SerialNumber))) S," &
                "CASE WHEN ISNULL(z.DocumentWait,0)<>1 THEN ISNULL(sn.SerialKmiaShra,0)-ISNULL(sn.SerialKmiaPay,0) ELSE 0 END P," &
                "CASE WHEN ISNULL(z.DocumentWait,0)=1 THEN ISNULL(sn.SerialKmiaPay,0) ELSE 0 END WO," &
                "CASE WHEN ISNULL(z.DocumentWait,0)=1 THEN ISNULL(sn.SerialKmiaShra,0) ELSE 0 END WI " &
                 RuleJoins.Replace("{LOCK}", " WITH(UPDLOCK,HOLDLOCK)") & "AND y.ItemID=@item AND CONVERT(nvarchar(400),LTRIM(RTRIM(sn.SerialNumber))) IN(" & names.ToString() & ")) x GROUP BY x.S"
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        ' A serial repeated across batches returns identical sums, so overwriting
                        ' the entry leaves it unchanged.
                        If Not r.IsDBNull(0) Then map(r.GetString(0)) = {If(r.IsDBNull(1), 0D, r.GetDecimal(1)), If(r.IsDBNull(2), 0D, r.GetDecimal(2)), If(r.IsDBNull(3), 0D, r.GetDecimal(3))}
                    End While
                End Using
            End Using
        Next
        ' Each input entry, duplicates included, is judged on its own and may add its own
        ' conflict.
        For Each raw In serials
            Dim key As String = Clean(raw)
            Dim q As Decimal() = Nothing
            Dim found As Boolean = map.TryGetValue(key, q)
            ' A serial with no rows counts as zero in all three totals.
            Dim permanent As Decimal = If(found, q(0), 0D), outWait As Decimal = If(found, q(1), 0D), inWait As Decimal = If(found, q(2), 0D)
            Dim code As String = String.Empty
            If takesOut Then
                ' Outgoing needs at least one unit not already reserved by waiting documents:
                ' permanent 1 with outWait 1 gives 0, which is below 1, so UnavailableCode.
                If permanent - outWait < 1D Then code = UnavailableCode
            ElseIf permanent + inWait > 0D Then
                code = InStockCode
            ElseIf kind = 3 AndAlso Not found Then
                code = NotSoldCode
            End If
            If code.Length > 0 Then result.Add(New Conflict() With {.Serial = key, .Code = code})
        Next
        Return result
    End Function

    ''' <summary>
    ''' Only these kinds are screened; CheckLine returns no conflicts for any other.
    ''' </summary>
    Public Shared Function ScreenKind(ByVal kind As Integer) As Boolean
        Return kind = 1 OrElse kind = 2 OrElse kind = 3 OrElse kind = 4 OrElse kind = 6 OrElse kind = 10 OrElse kind = 15 OrElse kind = 16
    End Function
    ''' <summary>
    ''' Kinds that remove serials: whatever VelratoSerialNumberEntry.IsPayDocument accepts, plus
    ''' kind 10.
    ''' </summary>
    Public Shared Function TakesOut(ByVal kind As Integer) As Boolean
        Return VelratoSerialNumberEntry.IsPayDocument(kind) OrElse kind = 10
    End Function
End Class
